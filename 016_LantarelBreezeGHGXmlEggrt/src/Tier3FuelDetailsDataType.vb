' Defines the Tier3FuelDetails XML root and two of its value wrappers. The root type extends
' TierFuelNameDateDetailsDataType with an emissions-details node, a single Item that holds one of
' the EquationC3C8, EquationC4C8 or EquationC5C8 input types, a molar volume constant, and
' parallel groups of carbon-content and molecular-weight determination details. On write,
' XmlSerializer picks Item's element name from the runtime type of the stored object; on read, it
' picks the type from the element name. The other properties each store one wrapper object and add
' no logic.
Imports System.Xml.Serialization

''' <summary>
''' XmlRoot lets an instance be written or read as a whole document whose root element is
''' Tier3FuelDetails in the ghg namespace. Members inherited from TierFuelNameDateDetailsDataType
''' are serialized together with the ones declared here.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("Tier3FuelDetails", Namespace:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class Tier3FuelDetailsDataType
    Inherits TierFuelNameDateDetailsDataType

    ''' <summary>
    ''' If this is Nothing, the EmissionsDetailsNode element is omitted on write.
    ''' </summary>
    Private emissionsDetailsNodeField As EmissionsDetailsNodeDataType

    ''' <summary>
    ''' Typed as Object because this position takes one of three input types. Only the types named
    ''' on Item can be serialized from it.
    ''' </summary>
    Private itemField As Object

    Private molarVolumeConstantValueField As Tier3FuelDetailsDataTypeMolarVolumeConstantValue

    ''' <summary>
    ''' The frequency, other-frequency, total-count and valid-count members come in matching sets
    ''' for carbon content and molecular weight. Each is stored independently, so any relation
    ''' between the counts is up to the code that fills them.
    ''' </summary>
    Private frequencyofCarbonContentDeterminationField As Tier3FuelDetailsDataTypeFrequencyofCarbonContentDetermination

    Private otherFrequencyofCarbonContentDeterminationField As Tier3FuelDetailsDataTypeOtherFrequencyofCarbonContentDetermination

    Private totalNumberCarbonContentDeterminationsField As Tier3FuelDetailsDataTypeTotalNumberCarbonContentDeterminations

    Private numberValidCarbonContentDeterminationsField As Tier3FuelDetailsDataTypeNumberValidCarbonContentDeterminations

    Private frequencyofMolecularWeightDeterminationField As Tier3FuelDetailsDataTypeFrequencyofMolecularWeightDetermination

    Private otherFrequencyofMolecularWeightDeterminationField As Tier3FuelDetailsDataTypeOtherFrequencyofMolecularWeightDetermination

    Private totalNumberMolecularWeightDeterminationsField As Tier3FuelDetailsDataTypeTotalNumberMolecularWeightDeterminations

    Private numberValidMolecularWeightDeterminationsField As Tier3FuelDetailsDataTypeNumberValidMolecularWeightDeterminations

    ''' <summary>
    ''' Like every wrapper-typed member here, a Nothing value drops the element.
    ''' </summary>
    Private numberofOperatingHoursSubstitutedFuelUsageField As Tier3FuelDetailsDataTypeNumberofOperatingHoursSubstitutedFuelUsage

    Public Property EmissionsDetailsNode() As EmissionsDetailsNodeDataType
        Get
            Return Me.emissionsDetailsNodeField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataType)
            Me.emissionsDetailsNodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Each XmlElement pairs an element name with a type. For example, storing a new
    ''' EquationC4C8InputsType writes an EquationC4C8Inputs element, and reading an
    ''' EquationC5C8Inputs element stores an EquationC5C8InputsType. An object of any other type
    ''' makes serialization throw, and Nothing leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EquationC4C8Inputs", GetType(EquationC4C8InputsType)), _
     System.Xml.Serialization.XmlElementAttribute("EquationC3C8Inputs", GetType(EquationC3C8InputsType)), _
     System.Xml.Serialization.XmlElementAttribute("EquationC5C8Inputs", GetType(EquationC5C8InputsType))> _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = value
        End Set
    End Property

    ''' <summary>
    ''' When set, it is written as a MolarVolumeConstantValue element holding an optional factorUOM
    ''' attribute and MVCList text.
    ''' </summary>
    Public Property MolarVolumeConstantValue() As Tier3FuelDetailsDataTypeMolarVolumeConstantValue
        Get
            Return Me.molarVolumeConstantValueField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeMolarVolumeConstantValue)
            Me.molarVolumeConstantValueField = value
        End Set
    End Property

    Public Property FrequencyofCarbonContentDetermination() As Tier3FuelDetailsDataTypeFrequencyofCarbonContentDetermination
        Get
            Return Me.frequencyofCarbonContentDeterminationField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeFrequencyofCarbonContentDetermination)
            Me.frequencyofCarbonContentDeterminationField = value
        End Set
    End Property

    Public Property OtherFrequencyofCarbonContentDetermination() As Tier3FuelDetailsDataTypeOtherFrequencyofCarbonContentDetermination
        Get
            Return Me.otherFrequencyofCarbonContentDeterminationField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeOtherFrequencyofCarbonContentDetermination)
            Me.otherFrequencyofCarbonContentDeterminationField = value
        End Set
    End Property

    Public Property TotalNumberCarbonContentDeterminations() As Tier3FuelDetailsDataTypeTotalNumberCarbonContentDeterminations
        Get
            Return Me.totalNumberCarbonContentDeterminationsField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeTotalNumberCarbonContentDeterminations)
            Me.totalNumberCarbonContentDeterminationsField = value
        End Set
    End Property

    Public Property NumberValidCarbonContentDeterminations() As Tier3FuelDetailsDataTypeNumberValidCarbonContentDeterminations
        Get
            Return Me.numberValidCarbonContentDeterminationsField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeNumberValidCarbonContentDeterminations)
            Me.numberValidCarbonContentDeterminationsField = value
        End Set
    End Property

    Public Property FrequencyofMolecularWeightDetermination() As Tier3FuelDetailsDataTypeFrequencyofMolecularWeightDetermination
        Get
            Return Me.frequencyofMolecularWeightDeterminationField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeFrequencyofMolecularWeightDetermination)
            Me.frequencyofMolecularWeightDeterminationField = value
        End Set
    End Property

    Public Property OtherFrequencyofMolecularWeightDetermination() As Tier3FuelDetailsDataTypeOtherFrequencyofMolecularWeightDetermination
        Get
            Return Me.otherFrequencyofMolecularWeightDeterminationField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeOtherFrequencyofMolecularWeightDetermination)
            Me.otherFrequencyofMolecularWeightDeterminationField = value
        End Set
    End Property

    Public Property TotalNumberMolecularWeightDeterminations() As Tier3FuelDetailsDataTypeTotalNumberMolecularWeightDeterminations
        Get
            Return Me.totalNumberMolecularWeightDeterminationsField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeTotalNumberMolecularWeightDeterminations)
            Me.totalNumberMolecularWeightDeterminationsField = value
        End Set
    End Property

    Public Property NumberValidMolecularWeightDeterminations() As Tier3FuelDetailsDataTypeNumberValidMolecularWeightDeterminations
        Get
            Return Me.numberValidMolecularWeightDeterminationsField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeNumberValidMolecularWeightDeterminations)
            Me.numberValidMolecularWeightDeterminationsField = value
        End Set
    End Property

    Public Property NumberofOperatingHoursSubstitutedFuelUsage() As Tier3FuelDetailsDataTypeNumberofOperatingHoursSubstitutedFuelUsage
        Get
            Return Me.numberofOperatingHoursSubstitutedFuelUsageField
        End Get
        Set(ByVal value As Tier3FuelDetailsDataTypeNumberofOperatingHoursSubstitutedFuelUsage)
            Me.numberofOperatingHoursSubstitutedFuelUsageField = value
        End Set
    End Property
End Class

''' <summary>
''' An anonymous wrapper that pairs a factorUOM attribute with MVCList text content, serving as the
''' type of MolarVolumeConstantValue.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class Tier3FuelDetailsDataTypeMolarVolumeConstantValue

    Private factorUOMField As factorUOM

    Private valueField As MVCList

    ''' <summary>
    ''' This property has the same name as the factorUOM enum, so inside this class the bare name
    ''' means the property. That is why the Specified getter spells out the full namespace to reach
    ''' blank.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property factorUOM() As factorUOM
        Get
            Return Me.factorUOMField
        End Get
        Set(ByVal value As factorUOM)
            Me.factorUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Reports False when the unit is blank, which keeps the factorUOM attribute off the element.
    ''' Unlike the UOMSpecified members in the input types, it has no EditorBrowsable attribute, so
    ''' it stays visible in IntelliSense.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property factorUOMSpecified() As Boolean
        Get
            Return Me.factorUOMField <> Lantarel.BreezeGHG.XmlEggrt.factorUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The MVCList value becomes the element text. No Specified partner governs it.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As MVCList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As MVCList)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps one SPCFrequencyList value as element text, with no unit attribute, unlike the
''' measured-value wrappers in the input types.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class Tier3FuelDetailsDataTypeFrequencyofCarbonContentDetermination

    Private valueField As SPCFrequencyList

    ''' <summary>
    ''' Because no Specified member exists, the way to omit this element is to leave
    ''' FrequencyofCarbonContentDetermination Nothing on the parent.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As SPCFrequencyList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As SPCFrequencyList)
            Me.valueField = value
        End Set
    End Property
End Class
