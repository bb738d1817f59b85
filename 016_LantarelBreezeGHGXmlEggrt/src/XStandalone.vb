' Maps report fragments to and from XML through XmlSerializer, with every class bound to one
' schema namespace. The fragments are Tier 4 CEMS details with quarterly totals, subpart X and Y
' process units, a monitoring location and common-stack counts. XmlSerializer builds the object
' graph from elements and attributes and writes it back out, and nothing else runs in these
' classes beyond getters, setters and two list-creating constructors. Small wrapper classes carry
' an enum or string as element text, or add a unit-of-measure attribute to a measured or
' calculated value. Each unit attribute has a Specified companion that decides whether it is
' written, and the file uses two styles for it: a stored flag the caller must set, or a value
' computed from whether the unit differs from blank. Tier4CEMSDetailsDataType is the shared base,
' and its XmlInclude list lets base-typed members carry the subpart X or Y variants.
Imports System.Xml.Serialization

''' <summary>
''' Wraps one IndicatorDataType so that it travels as the text of an element. AnonymousType marks it
''' as an inline schema type, so its element name comes from the member that refers to it rather
''' than from the class.
''' </summary>
<System.Serializable()> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThrough()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class FacilitySiteInfoDetailsAbbreviatedReport

    ''' <summary>
    ''' Holds the enum's default until assigned. With no Specified companion, the text is written on
    ''' every serialization.
    ''' </summary>
    Private valueField As IndicatorDataType

    ''' <summary>
    ''' XmlText puts the value directly inside the enclosing element as text instead of in a child
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As IndicatorDataType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds one subpart Y process-unit entry: the names of the units it covers and their CO2 process
''' emissions. It is a named (non-anonymous) type, which lets it serve as the element type of
''' SubpartYTier4CEMSDetailsDataType.YProcessUnits.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class YProcessUnitsDetailsDataType

    ''' <summary>
    ''' Stays Nothing until assigned. A Nothing array writes no ProcessUnitName element at all,
    ''' while an empty array writes an empty wrapper element.
    ''' </summary>
    Private processUnitNameField() As UnitNamesDataTypeUnitName

    Private carbonDioxideProcessEmissionsField As YProcessUnitsDetailsDataTypeCarbonDioxideProcessEmissions

    ''' <summary>
    ''' XmlArrayItem produces a ProcessUnitName wrapper element holding one UnitName child per array
    ''' entry. IsNullable False means a Nothing entry is not written as an xsi:nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("UnitName", IsNullable:=False)> _
    Public Property ProcessUnitName() As UnitNamesDataTypeUnitName()
        Get
            Return Me.processUnitNameField
        End Get
        Set(ByVal value As UnitNamesDataTypeUnitName())
            Me.processUnitNameField = value
        End Set
    End Property

    ''' <summary>
    ''' Has no Specified companion, so the element is written whenever the reference is set and left
    ''' out when it is Nothing.
    ''' </summary>
    Public Property CarbonDioxideProcessEmissions() As YProcessUnitsDetailsDataTypeCarbonDioxideProcessEmissions
        Get
            Return Me.carbonDioxideProcessEmissionsField
        End Get
        Set(ByVal value As YProcessUnitsDetailsDataTypeCarbonDioxideProcessEmissions)
            Me.carbonDioxideProcessEmissionsField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds a massUOM attribute to the measurement content inherited from MeasurementDetailsDataType.
''' It uses the stored-flag style, so the attribute appears only when massUOMSpecified has been set
''' True.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class YProcessUnitsDetailsDataTypeCarbonDioxideProcessEmissions
    Inherits MeasurementDetailsDataType

    Private massUOMField As massUOM

    ''' <summary>
    ''' Starts False, so assigning massUOM alone does not make the attribute appear on output.
    ''' </summary>
    Private massUOMFieldSpecified As Boolean

    ''' <summary>
    ''' XmlAttribute writes the unit as an attribute named massUOM on the emissions element rather
    ''' than as a child element.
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
    ''' Follows the XmlSerializer Specified convention. It is read before massUOM is written, and
    ''' when reading it is set True if the attribute was present, so after a round trip it reflects
    ''' the input. XmlIgnore keeps the flag out of the XML, and EditorBrowsable Never hides it from
    ''' IntelliSense.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Me.massUOMFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.massUOMFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Holds one subpart X process-unit entry: unit names plus four separate fraction measurements.
''' Each fraction has its own wrapper class and element, and any of them may be Nothing, in which
''' case it is omitted.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class XProcessUnitsDetailsDataType

    ''' <summary>
    ''' Behaves like the subpart Y array: Nothing writes no wrapper element, and an empty array
    ''' writes an empty one.
    ''' </summary>
    Private processUnitNameField() As UnitNamesDataTypeUnitName

    ''' <summary>
    ''' The two carbon dioxide fraction classes keep a stored Specified flag, but the methane and
    ''' nitrous oxide classes compute theirs from the unit. Setting fractionUOM therefore emits the
    ''' attribute for CH4 and N2O but not for these two unless their flag is also set.
    ''' </summary>
    Private carbonDioxideFractionField As XProcessUnitsDetailsDataTypeCarbonDioxideFraction

    Private carbonDioxideFractionProcessAndCombustionField As XProcessUnitsDetailsDataTypeCarbonDioxideFractionProcessAndCombustion

    Private methaneFractionField As XProcessUnitsDetailsDataTypeMethaneFraction

    Private nitrousOxideFractionField As XProcessUnitsDetailsDataTypeNitrousOxideFraction

    <System.Xml.Serialization.XmlArrayItemAttribute("UnitName", IsNullable:=False)> _
    Public Property ProcessUnitName() As UnitNamesDataTypeUnitName()
        Get
            Return Me.processUnitNameField
        End Get
        Set(ByVal value As UnitNamesDataTypeUnitName())
            Me.processUnitNameField = value
        End Set
    End Property

    Public Property CarbonDioxideFraction() As XProcessUnitsDetailsDataTypeCarbonDioxideFraction
        Get
            Return Me.carbonDioxideFractionField
        End Get
        Set(ByVal value As XProcessUnitsDetailsDataTypeCarbonDioxideFraction)
            Me.carbonDioxideFractionField = value
        End Set
    End Property

    Public Property CarbonDioxideFractionProcessAndCombustion() As XProcessUnitsDetailsDataTypeCarbonDioxideFractionProcessAndCombustion
        Get
            Return Me.carbonDioxideFractionProcessAndCombustionField
        End Get
        Set(ByVal value As XProcessUnitsDetailsDataTypeCarbonDioxideFractionProcessAndCombustion)
            Me.carbonDioxideFractionProcessAndCombustionField = value
        End Set
    End Property

    Public Property MethaneFraction() As XProcessUnitsDetailsDataTypeMethaneFraction
        Get
            Return Me.methaneFractionField
        End Get
        Set(ByVal value As XProcessUnitsDetailsDataTypeMethaneFraction)
            Me.methaneFractionField = value
        End Set
    End Property

    Public Property NitrousOxideFraction() As XProcessUnitsDetailsDataTypeNitrousOxideFraction
        Get
            Return Me.nitrousOxideFractionField
        End Get
        Set(ByVal value As XProcessUnitsDetailsDataTypeNitrousOxideFraction)
            Me.nitrousOxideFractionField = value
        End Set
    End Property
End Class

''' <summary>
''' A fraction measurement with a fractionUOM attribute controlled by a stored flag. This is the
''' same pattern as the subpart Y emissions unit.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class XProcessUnitsDetailsDataTypeCarbonDioxideFraction
    Inherits MeasurementDetailsDataType

    Private fractionUOMField As fractionUOM

    ''' <summary>
    ''' Starts False, so the fractionUOM attribute is omitted until a caller sets
    ''' fractionUOMSpecified True.
    ''' </summary>
    Private fractionUOMFieldSpecified As Boolean

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property fractionUOM() As fractionUOM
        Get
            Return Me.fractionUOMField
        End Get
        Set(ByVal value As fractionUOM)
            Me.fractionUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Set True by the serializer when it reads a fractionUOM attribute, and consulted by it before
    ''' writing one.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property fractionUOMSpecified() As Boolean
        Get
            Return Me.fractionUOMFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fractionUOMFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same layout and stored-flag behaviour as
''' XProcessUnitsDetailsDataTypeCarbonDioxideFraction, but appears under its own element in
''' XProcessUnitsDetailsDataType.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class XProcessUnitsDetailsDataTypeCarbonDioxideFractionProcessAndCombustion
    Inherits MeasurementDetailsDataType

    Private fractionUOMField As fractionUOM

    Private fractionUOMFieldSpecified As Boolean

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property fractionUOM() As fractionUOM
        Get
            Return Me.fractionUOMField
        End Get
        Set(ByVal value As fractionUOM)
            Me.fractionUOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property fractionUOMSpecified() As Boolean
        Get
            Return Me.fractionUOMFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fractionUOMFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' A fraction measurement whose Specified companion is computed from the unit rather than stored,
''' so callers only need to set fractionUOM.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class XProcessUnitsDetailsDataTypeMethaneFraction
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' The only state behind both fractionUOM and fractionUOMSpecified. No separate flag exists.
    ''' </summary>
    Private fractionUOMField As fractionUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property fractionUOM() As fractionUOM
        Get
            Return Me.fractionUOMField
        End Get
        Set(ByVal value As fractionUOM)
            Me.fractionUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter discards its argument, so the serializer's call during reading changes nothing.
    ''' The flag always follows the current fractionUOM.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property fractionUOMSpecified() As Boolean
        Get
            ' If fractionUOM is blank, this returns False and the attribute is left out. Any other
            ' member returns True and the attribute is written.
            Return fractionUOMField <> fractionUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Uses the same computed-flag design as the methane class: the attribute is present exactly when
''' fractionUOM is not blank.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class XProcessUnitsDetailsDataTypeNitrousOxideFraction
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' The only state the attribute and its computed Specified flag depend on.
    ''' </summary>
    Private fractionUOMField As fractionUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property fractionUOM() As fractionUOM
        Get
            Return Me.fractionUOMField
        End Get
        Set(ByVal value As fractionUOM)
            Me.fractionUOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property fractionUOMSpecified() As Boolean
        Get
            ' Blank gives False and no attribute. Any other unit gives True.
            Return fractionUOMField <> fractionUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Describes a monitoring location as three child elements: Name, Description and a Type wrapper.
''' Each is omitted when its value is Nothing.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class CEMSMonitoringLocationDataType

    ''' <summary>
    ''' A Nothing string produces no Name element, while an empty string produces an empty one.
    ''' </summary>
    Private nameField As String

    Private descriptionField As String

    ''' <summary>
    ''' Wrapped in its own class so the CEMSMonitoringUnitType enum is written as element text. A
    ''' Nothing reference leaves the Type element out.
    ''' </summary>
    Private typeField As CEMSMonitoringLocationDataTypeType

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    Public Property Type() As CEMSMonitoringLocationDataTypeType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As CEMSMonitoringLocationDataTypeType)
            Me.typeField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries one CEMSMonitoringUnitType as the text of the Type element.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CEMSMonitoringLocationDataTypeType

    ''' <summary>
    ''' With no Specified companion, the enum text is always written once the wrapper exists.
    ''' </summary>
    Private valueField As CEMSMonitoringUnitType

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As CEMSMonitoringUnitType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As CEMSMonitoringUnitType)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' The base for Tier 4 CEMS details. XmlInclude registers the three subpart variants, so a member
''' declared as this type can hold one of them, and the serializer then records the runtime type
''' with xsi:type. A derived class not listed here makes serialization fail with an
''' InvalidOperationException.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(SubpartTier4CEMSDetailsDataType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(SubpartYTier4CEMSDetailsDataType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(SubpartXTier4CEMSDetailsDataType)), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Tier4CEMSDetailsDataType

    ''' <summary>
    ''' Typed as the CEMSMonitoringLocation subclass rather than the data type, but its element is
    ''' still named after this property.
    ''' </summary>
    Private cEMSMonitoringLocationField As CEMSMonitoringLocation

    ''' <summary>
    ''' This and the four emissions members that follow use CalculatedDetailsDataType wrappers whose
    ''' unit attribute is written whenever massUOM is not blank.
    ''' </summary>
    Private cO2EmissionsAllBiomassFuelsCombinedField As Tier4CEMSDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined

    Private cO2EmissionsNonBiogenicField As Tier4CEMSDetailsDataTypeCO2EmissionsNonBiogenic

    Private annualCO2EmissionsMeasuredByCEMSField As Tier4CEMSDetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS

    Private totalCH4CombustionEmissionsField As Tier4CEMSDetailsDataTypeTotalCH4CombustionEmissions

    Private totalN2OCombustionEmissionsField As Tier4CEMSDetailsDataTypeTotalN2OCombustionEmissions

    ''' <summary>
    ''' Created in the constructor, so it is never Nothing on a new instance unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private tier4QuarterDetailsField As System.Collections.Generic.List(Of Tier4QuarterDetailsDataType)

    Private totalSourceOperatingHoursField As Tier4CEMSDetailsDataTypeTotalSourceOperatingHours

    ''' <summary>
    ''' Has no wrapper of its own in this file and is serialized as an OperatingHoursDetails element
    ''' when set.
    ''' </summary>
    Private operatingHoursDetailsField As OperatingHoursDetailsDataType

    Private carbonDioxideCombustionEmissionsField As Tier4CEMSDetailsDataTypeCarbonDioxideCombustionEmissions

    Private tierMethodologyStartDateField As TierMethodologyStartDate

    Private tierMethodologyEndDateField As TierMethodologyEndDate

    Private slipStreamIndicatorField As Tier4CEMSDetailsDataTypeSlipStreamIndicator

    ''' <summary>
    ''' A plain string element. Nothing omits it.
    ''' </summary>
    Private cEMSFuelField As String

    ''' <summary>
    ''' Creating the list here lets callers Add quarter entries without a null check. When reading,
    ''' the serializer appends to this existing list instead of replacing it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.tier4QuarterDetailsField = New System.Collections.Generic.List(Of Tier4QuarterDetailsDataType)
    End Sub

    Public Property CEMSMonitoringLocation() As CEMSMonitoringLocation
        Get
            Return Me.cEMSMonitoringLocationField
        End Get
        Set(ByVal value As CEMSMonitoringLocation)
            Me.cEMSMonitoringLocationField = value
        End Set
    End Property

    Public Property CO2EmissionsAllBiomassFuelsCombined() As Tier4CEMSDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
        Get
            Return Me.cO2EmissionsAllBiomassFuelsCombinedField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined)
            Me.cO2EmissionsAllBiomassFuelsCombinedField = value
        End Set
    End Property

    Public Property CO2EmissionsNonBiogenic() As Tier4CEMSDetailsDataTypeCO2EmissionsNonBiogenic
        Get
            Return Me.cO2EmissionsNonBiogenicField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeCO2EmissionsNonBiogenic)
            Me.cO2EmissionsNonBiogenicField = value
        End Set
    End Property

    Public Property AnnualCO2EmissionsMeasuredByCEMS() As Tier4CEMSDetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS
        Get
            Return Me.annualCO2EmissionsMeasuredByCEMSField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS)
            Me.annualCO2EmissionsMeasuredByCEMSField = value
        End Set
    End Property

    Public Property TotalCH4CombustionEmissions() As Tier4CEMSDetailsDataTypeTotalCH4CombustionEmissions
        Get
            Return Me.totalCH4CombustionEmissionsField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeTotalCH4CombustionEmissions)
            Me.totalCH4CombustionEmissionsField = value
        End Set
    End Property

    Public Property TotalN2OCombustionEmissions() As Tier4CEMSDetailsDataTypeTotalN2OCombustionEmissions
        Get
            Return Me.totalN2OCombustionEmissionsField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeTotalN2OCombustionEmissions)
            Me.totalN2OCombustionEmissionsField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement writes each list item as a repeated Tier4QuarterDetails sibling with no wrapper
    ''' element. An empty list writes nothing, and so does a list set to Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Tier4QuarterDetails")> _
    Public Property Tier4QuarterDetails() As System.Collections.Generic.List(Of Tier4QuarterDetailsDataType)
        Get
            Return Me.tier4QuarterDetailsField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of Tier4QuarterDetailsDataType))
            Me.tier4QuarterDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper keeps the hours as element text. See its class for why that text is a String.
    ''' </summary>
    Public Property TotalSourceOperatingHours() As Tier4CEMSDetailsDataTypeTotalSourceOperatingHours
        Get
            Return Me.totalSourceOperatingHoursField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeTotalSourceOperatingHours)
            Me.totalSourceOperatingHoursField = value
        End Set
    End Property

    Public Property OperatingHoursDetails() As OperatingHoursDetailsDataType
        Get
            Return Me.operatingHoursDetailsField
        End Get
        Set(ByVal value As OperatingHoursDetailsDataType)
            Me.operatingHoursDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other emissions members, this one wraps a MeasurementDetailsDataType, but it uses
    ''' the same blank-based unit flag.
    ''' </summary>
    Public Property CarbonDioxideCombustionEmissions() As Tier4CEMSDetailsDataTypeCarbonDioxideCombustionEmissions
        Get
            Return Me.carbonDioxideCombustionEmissionsField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeCarbonDioxideCombustionEmissions)
            Me.carbonDioxideCombustionEmissionsField = value
        End Set
    End Property

    Public Property TierMethodologyStartDate() As TierMethodologyStartDate
        Get
            Return Me.tierMethodologyStartDateField
        End Get
        Set(ByVal value As TierMethodologyStartDate)
            Me.tierMethodologyStartDateField = value
        End Set
    End Property

    Public Property TierMethodologyEndDate() As TierMethodologyEndDate
        Get
            Return Me.tierMethodologyEndDateField
        End Get
        Set(ByVal value As TierMethodologyEndDate)
            Me.tierMethodologyEndDateField = value
        End Set
    End Property

    ''' <summary>
    ''' An IndicatorDataType written as element text through its wrapper class.
    ''' </summary>
    Public Property SlipStreamIndicator() As Tier4CEMSDetailsDataTypeSlipStreamIndicator
        Get
            Return Me.slipStreamIndicatorField
        End Get
        Set(ByVal value As Tier4CEMSDetailsDataTypeSlipStreamIndicator)
            Me.slipStreamIndicatorField = value
        End Set
    End Property

    Public Property CEMSFuel() As String
        Get
            Return Me.cEMSFuelField
        End Get
        Set(ByVal value As String)
            Me.cEMSFuelField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members. It exists to carry XmlRoot, so a location can be serialized as a standalone
''' document whose root element is CEMSMonitoringLocation.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Class CEMSMonitoringLocation
    Inherits CEMSMonitoringLocationDataType
End Class

''' <summary>
''' A calculated CO2 amount with a massUOM attribute. The attribute's presence is computed from the
''' unit, so setting massUOM is enough to emit it.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class Tier4CEMSDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' The sole source for both the attribute value and massUOMSpecified.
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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, massUOM = blank gives False and the element has no unit attribute. Any
            ' other member gives True and the attribute is written.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Has the same computed-flag unit attribute as the biomass class, for the non-biogenic CO2 amount.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Tier4CEMSDetailsDataTypeCO2EmissionsNonBiogenic
    Inherits CalculatedDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Returns True only when a non-blank unit has been assigned.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Has the same computed-flag unit attribute, applied to the annual CO2 amount measured by CEMS.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Tier4CEMSDetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS
    Inherits CalculatedDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Blank means no attribute on output; any other unit means one is written.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Has the same computed-flag unit attribute, for total CH4 combustion emissions.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Tier4CEMSDetailsDataTypeTotalCH4CombustionEmissions
    Inherits CalculatedDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' True exactly when massUOM is not blank.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Has the same computed-flag unit attribute, for total N2O combustion emissions.
''' </summary>
<System.Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Class Tier4CEMSDetailsDataTypeTotalN2OCombustionEmissions
    Inherits CalculatedDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' True exactly when massUOM is not blank.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Holds one quarter entry: a quarter name and the cumulative CO2 mass. Its XmlRoot name matches
''' the element name used for Tier4QuarterDetails items, so a single entry serialized on its own
''' looks like one item of that list.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlRootAttribute("Tier4QuarterDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Tier4QuarterDetailsDataType

    ''' <summary>
    ''' A Nothing wrapper omits the QuarterName element.
    ''' </summary>
    Private quarterNameField As Tier4QuarterDetailsDataTypeQuarterName

    Private cumulativeCO2MassEmissionsField As Tier4QuarterDetailsDataTypeCumulativeCO2MassEmissions

    Public Property QuarterName() As Tier4QuarterDetailsDataTypeQuarterName
        Get
            Return Me.quarterNameField
        End Get
        Set(ByVal value As Tier4QuarterDetailsDataTypeQuarterName)
            Me.quarterNameField = value
        End Set
    End Property

    Public Property CumulativeCO2MassEmissions() As Tier4QuarterDetailsDataTypeCumulativeCO2MassEmissions
        Get
            Return Me.cumulativeCO2MassEmissionsField
        End Get
        Set(ByVal value As Tier4QuarterDetailsDataTypeCumulativeCO2MassEmissions)
            Me.cumulativeCO2MassEmissionsField = value
        End Set
    End Property
End Class

<System.Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Class Tier4QuarterDetailsDataTypeQuarterName

    ''' <summary>
    ''' Holds one QuarterNameList value. With no Specified companion, it is always written as the
    ''' element text.
    ''' </summary>
    Private valueField As QuarterNameList

    ''' <summary>
    ''' Writes the enum as text inside QuarterName rather than as a child element.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As QuarterNameList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As QuarterNameList)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' The cumulative CO2 mass for a quarter, with a unit attribute written whenever massUOM is not
''' blank.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier4QuarterDetailsDataTypeCumulativeCO2MassEmissions
    Inherits CalculatedDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Blank gives False and no attribute. Any other unit gives True.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Carries the total operating hours as the text of its element.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Class Tier4CEMSDetailsDataTypeTotalSourceOperatingHours

    ''' <summary>
    ''' Stored as a String because xsd maps xs:integer to String. No numeric parsing or range check
    ''' happens in this class.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' DataType integer ties the text to the schema's xs:integer type rather than xs:string.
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
''' A measured, not calculated, CO2 combustion amount that still uses the computed blank-based unit
''' flag.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier4CEMSDetailsDataTypeCarbonDioxideCombustionEmissions
    Inherits MeasurementDetailsDataType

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

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' True only for a non-blank massUOM.
            Return massUOMField <> massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

''' <summary>
''' Carries the slip-stream IndicatorDataType as element text.
''' </summary>
<System.Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class Tier4CEMSDetailsDataTypeSlipStreamIndicator

    ''' <summary>
    ''' Has no Specified companion, so the enum is always written.
    ''' </summary>
    Private valueField As IndicatorDataType

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As IndicatorDataType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Extends the Tier 4 details with subpart X process units. XmlRoot names the root
''' XTier4CEMSDetails when this class is serialized on its own, and the base's XmlInclude covers it
''' when it sits behind a base-typed member.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlRootAttribute("XTier4CEMSDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class SubpartXTier4CEMSDetailsDataType
    Inherits Tier4CEMSDetailsDataType

    ''' <summary>
    ''' Nothing until assigned. Nothing or an empty array writes no XProcessUnits elements.
    ''' </summary>
    Private xProcessUnitsField() As XProcessUnitsDetailsDataType

    ''' <summary>
    ''' XmlElement writes each entry as a repeated XProcessUnits sibling without a wrapper. This
    ''' differs from ProcessUnitName inside each entry, which does use a wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("XProcessUnits")> _
    Public Property XProcessUnits() As XProcessUnitsDetailsDataType()
        Get
            Return Me.xProcessUnitsField
        End Get
        Set(ByVal value As XProcessUnitsDetailsDataType())
            Me.xProcessUnitsField = value
        End Set
    End Property
End Class

''' <summary>
''' The subpart Y counterpart of the X variant. It adds YProcessUnits entries, and its root element
''' is named YTier4CEMSDetails.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute("YTier4CEMSDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class SubpartYTier4CEMSDetailsDataType
    Inherits Tier4CEMSDetailsDataType

    ''' <summary>
    ''' Nothing until assigned. A Nothing or empty array contributes no YProcessUnits elements.
    ''' </summary>
    Private yProcessUnitsField() As YProcessUnitsDetailsDataType

    ''' <summary>
    ''' Entries are written as repeated YProcessUnits siblings with no enclosing element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("YProcessUnits")> _
    Public Property YProcessUnits() As YProcessUnitsDetailsDataType()
        Get
            Return Me.yProcessUnitsField
        End Get
        Set(ByVal value As YProcessUnitsDetailsDataType())
            Me.yProcessUnitsField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds common-stack CEMS details: counts of process units and stationary combustion units, plus a
''' repeatable list of process unit types. XmlRoot lets it be serialized as a document rooted at
''' CommonStackCEMSDetails.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute("CommonStackCEMSDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonStackCEMSDetailsDataType

    ''' <summary>
    ''' A Nothing wrapper omits the TotalNumberProcessUnits element.
    ''' </summary>
    Private totalNumberProcessUnitsField As CommonStackCEMSDetailsDataTypeTotalNumberProcessUnits

    Private totalNumberStationaryCombustionUnitsField As CommonStackCEMSDetailsDataTypeTotalNumberStationaryCombustionUnits

    ''' <summary>
    ''' Created in the constructor, so callers can Add to it without a null check.
    ''' </summary>
    Private processUnitTypeField As System.Collections.Generic.List(Of CommonStackCEMSDetailsDataTypeProcessUnitType)

    ''' <summary>
    ''' Starts the list empty. When reading, the serializer adds ProcessUnitType items to this same
    ''' list.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.processUnitTypeField = New System.Collections.Generic.List(Of CommonStackCEMSDetailsDataTypeProcessUnitType)
    End Sub

    Public Property TotalNumberProcessUnits() As CommonStackCEMSDetailsDataTypeTotalNumberProcessUnits
        Get
            Return Me.totalNumberProcessUnitsField
        End Get
        Set(ByVal value As CommonStackCEMSDetailsDataTypeTotalNumberProcessUnits)
            Me.totalNumberProcessUnitsField = value
        End Set
    End Property

    Public Property TotalNumberStationaryCombustionUnits() As CommonStackCEMSDetailsDataTypeTotalNumberStationaryCombustionUnits
        Get
            Return Me.totalNumberStationaryCombustionUnitsField
        End Get
        Set(ByVal value As CommonStackCEMSDetailsDataTypeTotalNumberStationaryCombustionUnits)
            Me.totalNumberStationaryCombustionUnitsField = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry becomes a repeated ProcessUnitType element with no wrapper, and an empty list
    ''' writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ProcessUnitType")> _
    Public Property ProcessUnitType() As System.Collections.Generic.List(Of CommonStackCEMSDetailsDataTypeProcessUnitType)
        Get
            Return Me.processUnitTypeField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of CommonStackCEMSDetailsDataTypeProcessUnitType))
            Me.processUnitTypeField = value
        End Set
    End Property

End Class
