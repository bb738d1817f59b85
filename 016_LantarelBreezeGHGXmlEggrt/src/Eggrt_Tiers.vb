' Maps elements of the ghg XML namespace onto classes that System.Xml.Serialization.XmlSerializer
' reads and writes by reflection, so the property names, types and attributes fix the XML shape.
' Most classes either wrap one element's text in a Value property or carry a measured quantity
' that inherits MeasurementDetailsDataType and adds a unit-of-measure attribute. The XmlRoot
' container classes hold those wrappers as child elements. Tier4DetailsDataType nests a list of
' Tier4FTDetailsDataType, which in turn holds lists of Tier4FuelDetails and GHGasDetailsDataType.
' Apart from plain get/set, the only logic is in the ...Specified properties, which work out from
' a unit field whether the serializer writes that unit attribute.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

''' <summary>
''' Wraps the text of an element holding a count of process units. AnonymousType:=True means the
''' schema declares this type inline inside its parent element, so no named schema type corresponds
''' to the class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class CommonStackCEMSDetailsDataTypeTotalNumberProcessUnits
    
    ''' <summary>
    ''' Stays Nothing until it is assigned or read from XML. A Nothing value writes no text inside
    ''' the element.
    ''' </summary>
    Private valueField As String
    
    ''' <summary>
    ''' DataType integer tells the serializer to treat the text as xs:integer while the property
    ''' stores a String, so no .NET numeric range applies to the value; for example "12" round-trips
    ''' as the string "12".
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="integer")>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same shape as the process-unit count: a String holding xs:integer text for an element
''' counting stationary combustion units.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class CommonStackCEMSDetailsDataTypeTotalNumberStationaryCombustionUnits
    
    Private valueField As String
    
    ''' <summary>
    ''' The serializer handles the text as xs:integer, but the value is kept and returned as a
    ''' String with no conversion.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="integer")>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps an element whose text is the serialized form of a UnitType value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class CommonStackCEMSDetailsDataTypeProcessUnitType
    
    Private valueField As UnitType
    
    ''' <summary>
    ''' No DataType is given, so the serializer derives the text form from the UnitType type itself.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As UnitType
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a TierFuelCEMSDetails element and can be serialized on its own.
''' IsNullable:=False means a Nothing root is not written as an xsi:nil element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("TierFuelCEMSDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class TierFuelCEMSDetailsDataType
    
    ''' <summary>
    ''' Each child field below starts as Nothing. A child left as Nothing is omitted from the
    ''' written XML rather than written as an empty element.
    ''' </summary>
    Private fuelTypeField As TierFuelCEMSDetailsDataTypeFuelType
    
    Private otherFuelNameField As TierFuelCEMSDetailsDataTypeOtherFuelName
    
    Private blendFuelNameField As TierFuelCEMSDetailsDataTypeBlendFuelName
    
    Private tier4FuelDetailsField As Tier4FuelDetails
    
    ''' <summary>
    ''' Written as a FuelType child element in the ghg namespace, named after the property because
    ''' no XmlElement attribute renames it. Reordering these properties can change the order in
    ''' which the serializer writes the children.
    ''' </summary>
    Public Property FuelType() As TierFuelCEMSDetailsDataTypeFuelType
        Get
            Return Me.fuelTypeField
        End Get
        Set
            Me.fuelTypeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nothing in this class checks FuelType, OtherFuelName and BlendFuelName against each other.
    ''' Any combination of them can be set, and every non-Nothing one is written.
    ''' </summary>
    Public Property OtherFuelName() As TierFuelCEMSDetailsDataTypeOtherFuelName
        Get
            Return Me.otherFuelNameField
        End Get
        Set
            Me.otherFuelNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Blend fuel name, carried in its own wrapper type so that it maps to a separate child
    ''' element.
    ''' </summary>
    Public Property BlendFuelName() As TierFuelCEMSDetailsDataTypeBlendFuelName
        Get
            Return Me.blendFuelNameField
        End Get
        Set
            Me.blendFuelNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Holds a single Tier4FuelDetails element here, whereas Tier4FTDetailsDataType holds a list of
    ''' the same type.
    ''' </summary>
    Public Property Tier4FuelDetails() As Tier4FuelDetails
        Get
            Return Me.tier4FuelDetailsField
        End Get
        Set
            Me.tier4FuelDetailsField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps an element whose text is the serialized form of an SPCFuelList value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class TierFuelCEMSDetailsDataTypeFuelType
    
    Private valueField As SPCFuelList
    
    ''' <summary>
    ''' The text form comes from SPCFuelList. Text read from XML must therefore match a form that
    ''' type accepts, or deserialization of the whole document fails.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As SPCFuelList
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps free text naming a fuel. No format or length rule is applied here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class TierFuelCEMSDetailsDataTypeOtherFuelName
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps free text naming a fuel blend, with the same shape as the other-fuel name wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class TierFuelCEMSDetailsDataTypeBlendFuelName
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a Tier4Details element: two annual CO2 quantities followed by any
''' number of Tier4FTDetails children.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("Tier4Details", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class Tier4DetailsDataType
    
    Private annualCO2EmissionsField As Tier4DetailsDataTypeAnnualCO2Emissions
    
    Private annualBiogenicCO2EmissionsField As Tier4DetailsDataTypeAnnualBiogenicCO2Emissions
    
    ''' <summary>
    ''' Initialized to an empty list so callers can add items without a null check. An empty list
    ''' writes no Tier4FTDetails elements.
    ''' </summary>
    Private tier4FTDetailsField As List(Of Tier4FTDetailsDataType) = New List(Of Tier4FTDetailsDataType)()
    
    Public Property AnnualCO2Emissions() As Tier4DetailsDataTypeAnnualCO2Emissions
        Get
            Return Me.annualCO2EmissionsField
        End Get
        Set
            Me.annualCO2EmissionsField = value
        End Set
    End Property
    
    Public Property AnnualBiogenicCO2Emissions() As Tier4DetailsDataTypeAnnualBiogenicCO2Emissions
        Get
            Return Me.annualBiogenicCO2EmissionsField
        End Get
        Set
            Me.annualBiogenicCO2EmissionsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Because XmlElement is applied to a List, each item is written as a repeated sibling
    ''' Tier4FTDetails element with no wrapping element. For example, two items produce two
    ''' consecutive Tier4FTDetails elements directly under Tier4Details.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Tier4FTDetails")>  _
    Public Property Tier4FTDetails() As List(Of Tier4FTDetailsDataType)
        Get
            Return Me.tier4FTDetailsField
        End Get
        Set
            ' Assigning Nothing replaces the initialized list, and after that the getter returns
            ' Nothing to code that might otherwise iterate it without checking.
            Me.tier4FTDetailsField = value
        End Set
    End Property
End Class

''' <summary>
''' Annual CO2 quantity. The measured content comes from MeasurementDetailsDataType, and this class
''' adds a massUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier4DetailsDataTypeAnnualCO2Emissions
    Inherits MeasurementDetailsDataType
    
    ''' <summary>
    ''' Holds the unit that is written as the massUOM attribute of the element.
    ''' </summary>
    Private massUOMField As massUOM
    
    ''' <summary>
    ''' XmlAttribute places the unit on the element itself, named after the property. The property
    ''' shares its name with its type, and massUOM.blank in the flag below still resolves to the
    ''' type's member.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML. The serializer finds it through the XSpecified
    ''' naming convention and uses it to decide whether massUOM is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' The flag is derived from the unit rather than stored. A massUOM of blank gives
            ' False, and the attribute is omitted; any other value gives True, and it is written.
            ' The empty setter discards the True that the serializer assigns when it reads the
            ' attribute.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Annual biogenic CO2 quantity, built exactly like the annual CO2 quantity: measurement content
''' plus an optional massUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier4DetailsDataTypeAnnualBiogenicCO2Emissions
    Inherits MeasurementDetailsDataType
    
    ''' <summary>
    ''' Unit written as the massUOM attribute. It is left out of the XML while it equals blank.
    ''' </summary>
    Private massUOMField As massUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Same rule as the other mass quantities: True only when a unit other than blank is
            ' set. Assigning the flag has no effect.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a Tier4FTDetails element. It pairs one fuel type with lists of
''' per-fuel details and per-gas emission details.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("Tier4FTDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class Tier4FTDetailsDataType
    
    Private fuelTypeField As Tier4FTDetailsDataTypeFuelType
    
    ''' <summary>
    ''' Starts empty. Deserialized Tier4FuelDetails elements are added to the list that the getter
    ''' returns.
    ''' </summary>
    Private tier4FuelDetailsField As List(Of Tier4FuelDetails) = New List(Of Tier4FuelDetails)()
    
    ''' <summary>
    ''' Starts empty, so a fuel type with no gas entries writes no GHGasDetails elements.
    ''' </summary>
    Private gHGasDetailsField As List(Of GHGasDetailsDataType) = New List(Of GHGasDetailsDataType)()
    
    Public Property FuelType() As Tier4FTDetailsDataTypeFuelType
        Get
            Return Me.fuelTypeField
        End Get
        Set
            Me.fuelTypeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each item is written as its own Tier4FuelDetails element, with no wrapping element around
    ''' the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Tier4FuelDetails")>  _
    Public Property Tier4FuelDetails() As List(Of Tier4FuelDetails)
        Get
            Return Me.tier4FuelDetailsField
        End Get
        Set
            Me.tier4FuelDetailsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each item is written as a GHGasDetails element. Three gases produce three sibling
    ''' GHGasDetails elements after the fuel details.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GHGasDetails")>  _
    Public Property GHGasDetails() As List(Of GHGasDetailsDataType)
        Get
            Return Me.gHGasDetailsField
        End Get
        Set
            Me.gHGasDetailsField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps the fuel type as a free String. Unlike TierFuelCEMSDetailsDataTypeFuelType, which uses
''' SPCFuelList, any text is accepted here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier4FTDetailsDataTypeFuelType
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a GHGasDetails element: a gas name, its annual emissions quantity
''' and its CO2-equivalent quantity.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("GHGasDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class GHGasDetailsDataType
    
    ''' <summary>
    ''' All three children are created with the object. Their elements are therefore written even if
    ''' the caller never sets them, for example an empty GHGName element when the name's Value is
    ''' Nothing.
    ''' </summary>
    Private gHGNameField As GHGasDetailsDataTypeGHGName = New GHGasDetailsDataTypeGHGName()
    
    ''' <summary>
    ''' Pre-created quantity whose massUOM starts at the type's default, so whether the attribute
    ''' appears depends on whether that default is blank.
    ''' </summary>
    Private annualGHGEmissionsQuantityField As GHGasDetailsDataTypeAnnualGHGEmissionsQuantity = New GHGasDetailsDataTypeAnnualGHGEmissionsQuantity()
    
    Private annualCO2eEmissionsQuantityField As GHGasDetailsDataTypeAnnualCO2eEmissionsQuantity = New GHGasDetailsDataTypeAnnualCO2eEmissionsQuantity()
    
    Public Property GHGName() As GHGasDetailsDataTypeGHGName
        Get
            Return Me.gHGNameField
        End Get
        Set
            Me.gHGNameField = value
        End Set
    End Property
    
    Public Property AnnualGHGEmissionsQuantity() As GHGasDetailsDataTypeAnnualGHGEmissionsQuantity
        Get
            Return Me.annualGHGEmissionsQuantityField
        End Get
        Set
            Me.annualGHGEmissionsQuantityField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting this to Nothing removes the pre-created instance, and the element is then omitted
    ''' from the output.
    ''' </summary>
    Public Property AnnualCO2eEmissionsQuantity() As GHGasDetailsDataTypeAnnualCO2eEmissionsQuantity
        Get
            Return Me.annualCO2eEmissionsQuantityField
        End Get
        Set
            Me.annualCO2eEmissionsQuantityField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps the greenhouse-gas name as free text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class GHGasDetailsDataTypeGHGName
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Annual emissions of a single gas. The measurement content is inherited, and this class adds an
''' optional massUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class GHGasDetailsDataTypeAnnualGHGEmissionsQuantity
    Inherits MeasurementDetailsDataType
    
    Private massUOMField As massUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Returns False only when the unit is blank, and that suppresses the massUOM attribute
            ' on write. The value the serializer assigns on read is discarded.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' CO2-equivalent annual quantity with the same optional massUOM attribute as the per-gas quantity.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class GHGasDetailsDataTypeAnnualCO2eEmissionsQuantity
    Inherits MeasurementDetailsDataType
    
    Private massUOMField As massUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Here too the unit decides whether the attribute is written; the flag has no state of
            ' its own.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a FossilFuelUnit element: a fuel type and its annual quantity.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("FossilFuelUnit", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class FossilFuelUnitDataType
    
    ''' <summary>
    ''' Serialized directly as a FossilFuelType element containing the string. A Nothing value omits
    ''' the element.
    ''' </summary>
    Private fossilFuelTypeField As String
    
    Private annualQuantityOfFossilFuelField As FossilFuelUnitDataTypeAnnualQuantityOfFossilFuel
    
    Public Property FossilFuelType() As String
        Get
            Return Me.fossilFuelTypeField
        End Get
        Set
            Me.fossilFuelTypeField = value
        End Set
    End Property
    
    Public Property AnnualQuantityOfFossilFuel() As FossilFuelUnitDataTypeAnnualQuantityOfFossilFuel
        Get
            Return Me.annualQuantityOfFossilFuelField
        End Get
        Set
            Me.annualQuantityOfFossilFuelField = value
        End Set
    End Property
End Class

''' <summary>
''' Annual fossil fuel quantity that can carry a mass unit, a volume unit, both or neither as
''' attributes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class FossilFuelUnitDataTypeAnnualQuantityOfFossilFuel
    Inherits MeasurementDetailsDataType
    
    ''' <summary>
    ''' Each unit is tracked independently, and nothing here stops both from being set at once.
    ''' </summary>
    Private massUOMField As massUOM
    
    Private volUOMField As volUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Decides only the massUOM attribute, independently of volUOM.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property volUOM() As volUOM
        Get
            Return Me.volUOMField
        End Get
        Set
            Me.volUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property volUOMSpecified() As Boolean
        Get
            ' Decides only the volUOM attribute. For example, with massUOM set and volUOM left
            ' blank, only massUOM is written; with both non-blank, both attributes appear.
            Return Not (Me.volUOMField = volUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a Tier2HighHeatDetails element: the date of a heat value and the
''' measured heat value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("Tier2HighHeatDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class Tier2HighHeatDetailsDataType
    
    ''' <summary>
    ''' Nothing omits the date element entirely. Once the wrapper exists, however, its Date value is
    ''' always written.
    ''' </summary>
    Private dateofHighHeatValueField As Tier2HighHeatDetailsDataTypeDateofHighHeatValue
    
    Private highHeatValueField As Tier2HighHeatDetailsDataTypeHighHeatValue
    
    Public Property DateofHighHeatValue() As Tier2HighHeatDetailsDataTypeDateofHighHeatValue
        Get
            Return Me.dateofHighHeatValueField
        End Get
        Set
            Me.dateofHighHeatValueField = value
        End Set
    End Property
    
    Public Property HighHeatValue() As Tier2HighHeatDetailsDataTypeHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set
            Me.highHeatValueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps a calendar date as element text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier2HighHeatDetailsDataTypeDateofHighHeatValue
    
    ''' <summary>
    ''' Because Date is a value type, this field is never Nothing. An unset wrapper holds the
    ''' default Date and writes 0001-01-01.
    ''' </summary>
    Private valueField As Date
    
    ''' <summary>
    ''' DataType date makes the serializer write and read only the xs:date part, yyyy-MM-dd. Any
    ''' time of day set on the value is dropped on write and comes back as midnight on read.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")>  _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Measured high heat value with an optional heatUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier2HighHeatDetailsDataTypeHighHeatValue
    Inherits MeasurementDetailsDataType
    
    Private heatUOMField As heatUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property heatUOM() As heatUOM
        Get
            Return Me.heatUOMField
        End Get
        Set
            Me.heatUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property heatUOMSpecified() As Boolean
        Get
            ' True only when heatUOM is not blank, so the heat unit attribute is omitted while the
            ' unit is blank.
            Return Not (Me.heatUOMField = heatUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a Tier3FuelSamplingDetails element: one month's fuel quantity,
''' molecular weight and carbon content.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("Tier3FuelSamplingDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class Tier3FuelSamplingDetailsDataType
    
    ''' <summary>
    ''' The month is a free-text wrapper; no range or spelling of month names is enforced here.
    ''' </summary>
    Private monthNameField As Tier3FuelSamplingDetailsDataTypeMonthName
    
    Private totalQuantityofFuelField As Tier3FuelSamplingDetailsDataTypeTotalQuantityofFuel
    
    Private molecularWeightofFuelField As Tier3FuelSamplingDetailsDataTypeMolecularWeightofFuel
    
    Private carbonContentField As Tier3FuelSamplingDetailsDataTypeCarbonContent
    
    Public Property MonthName() As Tier3FuelSamplingDetailsDataTypeMonthName
        Get
            Return Me.monthNameField
        End Get
        Set
            Me.monthNameField = value
        End Set
    End Property
    
    Public Property TotalQuantityofFuel() As Tier3FuelSamplingDetailsDataTypeTotalQuantityofFuel
        Get
            Return Me.totalQuantityofFuelField
        End Get
        Set
            Me.totalQuantityofFuelField = value
        End Set
    End Property
    
    Public Property MolecularWeightofFuel() As Tier3FuelSamplingDetailsDataTypeMolecularWeightofFuel
        Get
            Return Me.molecularWeightofFuelField
        End Get
        Set
            Me.molecularWeightofFuelField = value
        End Set
    End Property
    
    Public Property CarbonContent() As Tier3FuelSamplingDetailsDataTypeCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set
            Me.carbonContentField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps the month name as free text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3FuelSamplingDetailsDataTypeMonthName
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Sampled fuel quantity with an optional massUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3FuelSamplingDetailsDataTypeTotalQuantityofFuel
    Inherits MeasurementDetailsDataType
    
    Private massUOMField As massUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set
            Me.massUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property massUOMSpecified() As Boolean
        Get
            ' The mass unit attribute is written only when the unit is not blank.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Molecular weight of the fuel with an optional molewtUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3FuelSamplingDetailsDataTypeMolecularWeightofFuel
    Inherits MeasurementDetailsDataType
    
    Private molewtUOMField As molewtUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property molewtUOM() As molewtUOM
        Get
            Return Me.molewtUOMField
        End Get
        Set
            Me.molewtUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property molewtUOMSpecified() As Boolean
        Get
            ' False when molewtUOM equals blank, so the unit attribute is left out. The setter
            ' ignores what the serializer assigns.
            Return Not (Me.molewtUOMField = molewtUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Carbon content of the fuel with an optional carboncontentUOM attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3FuelSamplingDetailsDataTypeCarbonContent
    Inherits MeasurementDetailsDataType
    
    Private carboncontentUOMField As carboncontentUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property carboncontentUOM() As carboncontentUOM
        Get
            Return Me.carboncontentUOMField
        End Get
        Set
            Me.carboncontentUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property carboncontentUOMSpecified() As Boolean
        Get
            ' True only for a non-blank carboncontentUOM, which controls whether that attribute is
            ' written.
            Return Not (Me.carboncontentUOMField = carboncontentUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Serves as the root type for a Tier3CCDetails element: a measurement date with its molecular
''' weight and carbon content. It reuses no wrapper classes from the fuel sampling type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.Xml.Serialization.XmlRootAttribute("Tier3CCDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class Tier3CCDetailsDataType
    
    ''' <summary>
    ''' A Nothing wrapper omits the date element. A present wrapper always writes a date, even when
    ''' its value is unset.
    ''' </summary>
    Private dateofMeasurementField As Tier3CCDetailsDataTypeDateofMeasurement
    
    Private molecularWeightofFuelField As Tier3CCDetailsDataTypeMolecularWeightofFuel
    
    Private carbonContentField As Tier3CCDetailsDataTypeCarbonContent
    
    Public Property DateofMeasurement() As Tier3CCDetailsDataTypeDateofMeasurement
        Get
            Return Me.dateofMeasurementField
        End Get
        Set
            Me.dateofMeasurementField = value
        End Set
    End Property
    
    Public Property MolecularWeightofFuel() As Tier3CCDetailsDataTypeMolecularWeightofFuel
        Get
            Return Me.molecularWeightofFuelField
        End Get
        Set
            Me.molecularWeightofFuelField = value
        End Set
    End Property
    
    Public Property CarbonContent() As Tier3CCDetailsDataTypeCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set
            Me.carbonContentField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps a measurement date. DataType date on Value keeps only the yyyy-MM-dd part, and an unset
''' value writes 0001-01-01.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3CCDetailsDataTypeDateofMeasurement
    
    Private valueField As Date
    
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")>  _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Molecular weight, built like the Tier3 sampling one but as a separate class, so changes to one
''' do not affect the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3CCDetailsDataTypeMolecularWeightofFuel
    Inherits MeasurementDetailsDataType
    
    Private molewtUOMField As molewtUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property molewtUOM() As molewtUOM
        Get
            Return Me.molewtUOMField
        End Get
        Set
            Me.molewtUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property molewtUOMSpecified() As Boolean
        Get
            ' Derived from molewtUOM: blank means the attribute is not written.
            Return Not (Me.molewtUOMField = molewtUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class

''' <summary>
''' Carbon content with an optional carboncontentUOM attribute, parallel to the fuel sampling class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.SerializableAttribute(),  _
System.Diagnostics.DebuggerStepThroughAttribute(),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class Tier3CCDetailsDataTypeCarbonContent
    Inherits MeasurementDetailsDataType
    
    Private carboncontentUOMField As carboncontentUOM
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property carboncontentUOM() As carboncontentUOM
        Get
            Return Me.carboncontentUOMField
        End Get
        Set
            Me.carboncontentUOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property carboncontentUOMSpecified() As Boolean
        Get
            ' The carbon content unit attribute is written only when the unit differs from blank.
            ' Assigning this flag changes nothing.
            Return Not (Me.carboncontentUOMField = carboncontentUOM.blank)
        End Get
        Set
        End Set
    End Property
End Class
