' Defines plain data classes that XmlSerializer maps onto XML elements in one shared schema
' namespace: Tier 3 fuel-detail counters and frequencies, Tier 4 fuel emission nodes, inputs for
' equations C10 and C13, biogenic CO2 sample results and a unit-level Tier 4 details container.
' Each class only stores values behind properties, and attributes decide how each member is
' written: XmlText makes a value the element's text, XmlAttributeAttribute makes it an attribute,
' and XmlIgnore hides helper flags. Optional members rely on the serializer's "NameSpecified"
' convention: a False flag keeps the member out of the output. Some flags are computed from an
' enum's blank member or a Nullable's HasValue, while others are stored and must be set by the
' caller. Outer types such as Tier4FuelDetailsDataType and UnitTier4DetailsDataType hold
' references to the smaller value classes, so a document is built by filling that object tree and
' handing the root to XmlSerializer.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Diagnostics
Imports System.CodeDom.Compiler

''' <summary>
''' Holds free text as the element's content, with no unit attribute. AnonymousType means the
''' element's schema type is declared inline, so the class is tied to the element that contains it
''' rather than being a reusable named type.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code")> _
Public Class Tier3FuelDetailsDataTypeOtherFrequencyofCarbonContentDetermination

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' XmlText writes this string as the element's inner text. A Nothing value gives an element
    ''' with no content; an empty string gives the same.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries an integer count as text. Keeping it a String leaves the digits exactly as supplied, so
''' a value such as "12" round-trips unchanged and no width limit of a numeric type applies.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough()> _
Public Class Tier3FuelDetailsDataTypeTotalNumberCarbonContentDeterminations

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' DataType "integer" tells the serializer the text is an XML Schema integer. No parsing or
    ''' range check happens in this class, so malformed digits are not caught here.
    ''' </summary>
    <XmlText(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Same shape as the total-count class above: one integer-typed text value kept as a string. Keep
''' the two counts separate when filling them, because they are distinct elements.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class Tier3FuelDetailsDataTypeNumberValidCarbonContentDeterminations

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlText(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Unlike its sibling "Other…" class, the text here is an SPCFrequencyList enum value. The
''' serializer writes the enum member's XML name, so only listed members can appear, and the text of
''' an unknown member fails on read.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class Tier3FuelDetailsDataTypeFrequencyofMolecularWeightDetermination

    ''' <summary>
    ''' Value type field. A fresh instance holds the enum's zero member, and because there is no
    ''' Specified flag that member is always written as the text.
    ''' </summary>
    Private valueField As SPCFrequencyList

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlText()> _
    Public Property Value() As SPCFrequencyList
        Get
            Return valueField
        End Get
        Set(ByVal value As SPCFrequencyList)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Free-text counterpart to the enum-based molecular weight frequency, for a frequency outside
''' SPCFrequencyList.
''' </summary>
<Serializable(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code"), _
 DebuggerStepThrough()> _
Public Class Tier3FuelDetailsDataTypeOtherFrequencyofMolecularWeightDetermination

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlText()> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Integer-typed text held as a string, like the carbon content totals. It is written verbatim.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier3FuelDetailsDataTypeTotalNumberMolecularWeightDeterminations

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlText(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Integer text for the valid determination count. Nothing here compares it against the total
''' count.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code")> _
Public Class Tier3FuelDetailsDataTypeNumberValidMolecularWeightDeterminations

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlText(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Integer text plus an optional timeUOM attribute giving the unit for the count of substituted
''' hours.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class Tier3FuelDetailsDataTypeNumberofOperatingHoursSubstitutedFuelUsage

    Private timeUOMField As timeUOM

    Private valueField As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The property shares its name with its enum type. For that reason the comparison below uses
    ''' the Global-qualified enum path, so that the blank member is read from the type and not
    ''' through this property.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property timeUOM() As timeUOM
        Get
            Return timeUOMField
        End Get
        Set(ByVal value As timeUOM)
            timeUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Read by the serializer to decide whether to write the timeUOM attribute. It is True for
    ''' every member except blank, so setting timeUOM to blank drops the attribute. The setter
    ''' discards its input: after a read the flag still comes from the field alone.
    ''' </summary>
    <XmlIgnore()> _
    Public Property timeUOMSpecified() As Boolean
        Get
            Return Not (timeUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.timeUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' With timeUOM set to a non-blank member and Value "40", the element carries that unit as an
    ''' attribute and "40" as its text.
    ''' </summary>
    <XmlText(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return valueField
        End Get
        Set(ByVal value As String)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' XmlRoot lets this class be the top element of a document, with the same members as
''' Tier4FuelDetailsDataType. IsNullable False means a Nothing root is not written as an xsi:nil
''' element.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlRoot([Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class Tier4FuelDetails
    Inherits Tier4FuelDetailsDataType

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Groups one Tier 4 fuel's emission results with the inputs to equations C10 and C13. All three
''' references start as Nothing, and the serializer leaves out any child element whose reference is
''' Nothing.
''' </summary>
<Serializable(), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class Tier4FuelDetailsDataType

    ''' <summary>
    ''' Child element holding the four CH4 and N2O mass results.
    ''' </summary>
    Private emissionsNodeDetailsField As Tier4FuelEmissionsDetailsNodeDataType

    Private equationC10InputsField As EquationC10InputsType

    Private equationC13InputsField As EquationC13InputsType

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property EmissionsNodeDetails() As Tier4FuelEmissionsDetailsNodeDataType
        Get
            Return emissionsNodeDetailsField
        End Get
        Set(ByVal value As Tier4FuelEmissionsDetailsNodeDataType)
            emissionsNodeDetailsField = value
        End Set
    End Property

    Public Property EquationC10Inputs() As EquationC10InputsType
        Get
            Return equationC10InputsField
        End Get
        Set(ByVal value As EquationC10InputsType)
            equationC10InputsField = value
        End Set
    End Property

    Public Property EquationC13Inputs() As EquationC13InputsType
        Get
            Return equationC13InputsField
        End Get
        Set(ByVal value As EquationC13InputsType)
            equationC13InputsField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds four mass results: CH4 and N2O totals, and each one as a CO2 equivalent. Each result is
''' its own class so that each can carry a mass unit attribute alongside the members inherited from
''' CalculatedDetailsDataType.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code")> _
Public Class Tier4FuelEmissionsDetailsNodeDataType

    Private totalCH4CombustionEmissionsField As Tier4FuelEmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions

    Private totalN2OCombustionEmissionsField As Tier4FuelEmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions

    Private cH4EmissionsCO2EquivalentField As Tier4FuelEmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent

    Private n2OEmissionsCO2EquivalentField As Tier4FuelEmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property TotalCH4CombustionEmissions() As Tier4FuelEmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions
        Get
            Return totalCH4CombustionEmissionsField
        End Get
        Set(ByVal value As Tier4FuelEmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions)
            totalCH4CombustionEmissionsField = value
        End Set
    End Property

    Public Property TotalN2OCombustionEmissions() As Tier4FuelEmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions
        Get
            Return totalN2OCombustionEmissionsField
        End Get
        Set(ByVal value As Tier4FuelEmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions)
            totalN2OCombustionEmissionsField = value
        End Set
    End Property

    Public Property CH4EmissionsCO2Equivalent() As Tier4FuelEmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
        Get
            Return cH4EmissionsCO2EquivalentField
        End Get
        Set(ByVal value As Tier4FuelEmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent)
            cH4EmissionsCO2EquivalentField = value
        End Set
    End Property

    Public Property N2OEmissionsCO2Equivalent() As Tier4FuelEmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
        Get
            Return n2OEmissionsCO2EquivalentField
        End Get
        Set(ByVal value As Tier4FuelEmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent)
            n2OEmissionsCO2EquivalentField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds a massUOM attribute to the CalculatedDetailsDataType members. The same pattern repeats in
''' the next three classes.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code")> _
Public Class Tier4FuelEmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions
    Inherits CalculatedDetailsDataType

    Private massUOMField As massUOM

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The property and its enum type share a name, which is why the check below qualifies blank
    ''' with the Global path.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return massUOMField
        End Get
        Set(ByVal value As massUOM)
            massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The massUOM attribute is written only when the unit is not blank. Assignments to this flag
    ''' are ignored, so the only way to suppress the attribute is to set massUOM to blank.
    ''' </summary>
    <XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Not (massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' N2O total mass result. Its unit handling is the same as the CH4 total.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier4FuelEmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions
    Inherits CalculatedDetailsDataType

    Private massUOMField As massUOM

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return massUOMField
        End Get
        Set(ByVal value As massUOM)
            massUOMField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Not (massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' CH4 expressed as a CO2 equivalent, with its own optional mass unit attribute.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code")> _
Public Class Tier4FuelEmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    Private massUOMField As massUOM

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return massUOMField
        End Get
        Set(ByVal value As massUOM)
            massUOMField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Not (massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' N2O expressed as a CO2 equivalent. An unset (blank) unit leaves the attribute out.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 DesignerCategory("code")> _
Public Class Tier4FuelEmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    Private massUOMField As massUOM

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return massUOMField
        End Get
        Set(ByVal value As massUOM)
            massUOMField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Not (massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Inputs for equation C10: an annual heat input and an optional choice of whether the default CH4
''' emission factor is used.
''' </summary>
<Serializable(), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 DesignerCategory("code")> _
Public Class EquationC10InputsType

    Private annualHeatInputField As EquationC10InputsTypeAnnualHeatInput

    ''' <summary>
    ''' Nothing means the choice was not made. HasValue drives whether the element is written.
    ''' </summary>
    Private useDefaultCh4EfField As Nullable(Of Boolean)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property AnnualHeatInput() As EquationC10InputsTypeAnnualHeatInput
        Get
            Return annualHeatInputField
        End Get
        Set(ByVal value As EquationC10InputsTypeAnnualHeatInput)
            annualHeatInputField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning True or False causes the element to be emitted. Assigning Nothing removes it from
    ''' the output.
    ''' </summary>
    Public Property UseDefaultCh4Ef() As Nullable(Of Boolean)
        Get
            Return useDefaultCh4EfField
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            useDefaultCh4EfField = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the editor's member lists and from XML. It is True exactly when UseDefaultCh4Ef
    ''' has a value, and assignments to it are dropped.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     XmlIgnore()> _
    Public Property UseDefaultCh4EfSpecified() As Boolean
        Get
            Return useDefaultCh4EfField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' A decimal heat quantity as element text, with an optional MMBtuUOM unit attribute.
''' </summary>
<Serializable(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code"), _
 DebuggerStepThrough()> _
Public Class EquationC10InputsTypeAnnualHeatInput

    Private uOMField As MMBtuUOM

    Private valueField As Decimal

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' No name clash with its type here, so the blank check below can name MMBtuUOM directly.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property UOM() As MMBtuUOM
        Get
            Return uOMField
        End Get
        Set(ByVal value As MMBtuUOM)
            uOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The unit attribute appears only for non-blank units. The setter is a no-op.
    ''' </summary>
    <XmlIgnore(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            Return Not (uOMField = MMBtuUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Value is a Decimal with no Specified flag, so it is always written. An unset value appears
    ''' as 0, not as an absent element.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As Decimal
        Get
            Return valueField
        End Get
        Set(ByVal value As Decimal)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Inputs for equation C13: fuel quantity, high heat value, a carbon F factor and Vff. Each is a
''' separate class with its own value and unit, and any left as Nothing is omitted.
''' </summary>
<Serializable(), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code")> _
Public Class EquationC13InputsType

    Private fuelQuantityField As EquationC13InputsTypeFuelQuantity

    Private highHeatValueField As EquationC13InputsTypeHighHeatValue

    Private carbonFFactorField As EquationC13InputsTypeCarbonFFactor

    Private vffField As EquationC13InputsTypeVff

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property FuelQuantity() As EquationC13InputsTypeFuelQuantity
        Get
            Return fuelQuantityField
        End Get
        Set(ByVal value As EquationC13InputsTypeFuelQuantity)
            fuelQuantityField = value
        End Set
    End Property

    Public Property HighHeatValue() As EquationC13InputsTypeHighHeatValue
        Get
            Return highHeatValueField
        End Get
        Set(ByVal value As EquationC13InputsTypeHighHeatValue)
            highHeatValueField = value
        End Set
    End Property

    Public Property CarbonFFactor() As EquationC13InputsTypeCarbonFFactor
        Get
            Return carbonFFactorField
        End Get
        Set(ByVal value As EquationC13InputsTypeCarbonFFactor)
            carbonFFactorField = value
        End Set
    End Property

    Public Property Vff() As EquationC13InputsTypeVff
        Get
            Return vffField
        End Get
        Set(ByVal value As EquationC13InputsTypeVff)
            vffField = value
        End Set
    End Property
End Class

''' <summary>
''' Fuel quantity whose unit is free text rather than an enum, so no blank check exists.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC13InputsTypeFuelQuantity

    Private uOMField As String

    Private valueField As Decimal

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' As a String attribute, it is left out when Nothing and written as given otherwise. Nothing
    ''' restricts it to particular units.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property UOM() As String
        Get
            Return uOMField
        End Get
        Set(ByVal value As String)
            uOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Always written. A quantity of 1250.5 appears as the text "1250.5", formatted independently
    ''' of culture.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As Decimal
        Get
            Return valueField
        End Get
        Set(ByVal value As Decimal)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' High heat value with an enum unit that is dropped when blank.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code"), _
 DebuggerStepThrough()> _
Public Class EquationC13InputsTypeHighHeatValue

    Private uOMField As C13HighHeatValueUOM

    Private valueField As Decimal

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property UOM() As C13HighHeatValueUOM
        Get
            Return uOMField
        End Get
        Set(ByVal value As C13HighHeatValueUOM)
            uOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Computed from the unit field and not stored. Input to the setter is ignored.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     XmlIgnore()> _
    Public Property UOMSpecified() As Boolean
        Get
            Return Not (uOMField = C13HighHeatValueUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Always written. For example, 1.028 with a blank unit becomes element text "1.028" with no
    ''' UOM attribute.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As Decimal
        Get
            Return valueField
        End Get
        Set(ByVal value As Decimal)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Carbon F factor value with an optional C13CarbonFFactorUOM unit.
''' </summary>
<Serializable(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough()> _
Public Class EquationC13InputsTypeCarbonFFactor

    Private uOMField As C13CarbonFFactorUOM

    Private valueField As Decimal

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property UOM() As C13CarbonFFactorUOM
        Get
            Return uOMField
        End Get
        Set(ByVal value As C13CarbonFFactorUOM)
            uOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute is written only for a non-blank unit. The flag cannot be forced by assignment.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     XmlIgnore()> _
    Public Property UOMSpecified() As Boolean
        Get
            Return Not (uOMField = C13CarbonFFactorUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <XmlText()> _
    Public Property Value() As Decimal
        Get
            Return valueField
        End Get
        Set(ByVal value As Decimal)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Vff value with an optional C13VffUOM unit.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code")> _
Public Class EquationC13InputsTypeVff

    Private uOMField As C13VffUOM

    Private valueField As Decimal

    Public Sub New()
        MyBase.New()
    End Sub

    <XmlAttributeAttribute()> _
    Public Property UOM() As C13VffUOM
        Get
            Return uOMField
        End Get
        Set(ByVal value As C13VffUOM)
            uOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the other C13 units: blank means no attribute, and the setter does nothing.
    ''' </summary>
    <XmlIgnore(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            Return Not (uOMField = C13VffUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <XmlText()> _
    Public Property Value() As Decimal
        Get
            Return valueField
        End Get
        Set(ByVal value As Decimal)
            valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Two lists of sample results, one for MSW samples and one for non-MSW samples. XmlElement with no
''' wrapper means each list item becomes a repeated sibling element of the given name.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code")> _
Public Class UnitsCDetailsDataTypeBioGenicCO2VerificationDetails

    Private bioGenicCO2VerificationMSWField As List(Of BioGenicCO2SampleAnalysisResultsDataType)

    Private bioGenicCO2VerificationNonMSWField As List(Of BioGenicCO2SampleAnalysisResultsDataType)

    ''' <summary>
    ''' Both lists are created here so that callers can Add items straight away. An empty list
    ''' produces no elements. The setters can still replace a list with Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        bioGenicCO2VerificationMSWField = New List(Of BioGenicCO2SampleAnalysisResultsDataType)()
        bioGenicCO2VerificationNonMSWField = New List(Of BioGenicCO2SampleAnalysisResultsDataType)()
    End Sub

    ''' <summary>
    ''' Three MSW results yield three consecutive BioGenicCO2VerificationMSW elements directly
    ''' inside this element.
    ''' </summary>
    <XmlElement("BioGenicCO2VerificationMSW")> _
    Public Property BioGenicCO2VerificationMSW() As List(Of BioGenicCO2SampleAnalysisResultsDataType)
        Get
            Return bioGenicCO2VerificationMSWField
        End Get
        Set(ByVal value As List(Of BioGenicCO2SampleAnalysisResultsDataType))
            bioGenicCO2VerificationMSWField = value
        End Set
    End Property

    <XmlElement("BioGenicCO2VerificationNonMSW")> _
    Public Property BioGenicCO2VerificationNonMSW() As List(Of BioGenicCO2SampleAnalysisResultsDataType)
        Get
            Return bioGenicCO2VerificationNonMSWField
        End Get
        Set(ByVal value As List(Of BioGenicCO2SampleAnalysisResultsDataType))
            bioGenicCO2VerificationNonMSWField = value
        End Set
    End Property
End Class

''' <summary>
''' One biogenic CO2 sample result plus an optional quarter. Unlike the unit flags elsewhere, the
''' quarter flag here is stored and not computed.
''' </summary>
<Serializable(), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class BioGenicCO2SampleAnalysisResultsDataType

    Private sampleAnalysisResultsField As BioGenicCO2SampleAnalysisResultsDataTypeSampleAnalysisResults

    Private quarterField As QuarterNameList

    ''' <summary>
    ''' Backing flag for QuarterSpecified. It defaults to False, so Quarter stays out of the output
    ''' until the flag is set.
    ''' </summary>
    Private quarterFieldSpecified As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property SampleAnalysisResults() As BioGenicCO2SampleAnalysisResultsDataTypeSampleAnalysisResults
        Get
            Return sampleAnalysisResultsField
        End Get
        Set(ByVal value As BioGenicCO2SampleAnalysisResultsDataTypeSampleAnalysisResults)
            sampleAnalysisResultsField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Quarter alone does not emit it. QuarterSpecified must also be set to True.
    ''' </summary>
    Public Property Quarter() As QuarterNameList
        Get
            Return quarterField
        End Get
        Set(ByVal value As QuarterNameList)
            quarterField = value
        End Set
    End Property

    ''' <summary>
    ''' The serializer reads this to decide whether to write Quarter, and sets it to True when a
    ''' Quarter element is read, so after a load it shows whether the source contained one.
    ''' </summary>
    <XmlIgnore()> _
    Public Property QuarterSpecified() As Boolean
        Get
            Return quarterFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            quarterFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Adds a fractionUOM attribute to the MeasureValue inherited from MeasurementDetailsDataType6.
''' </summary>
<Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough()> _
Public Class BioGenicCO2SampleAnalysisResultsDataTypeSampleAnalysisResults
    Inherits MeasurementDetailsDataType6

    Private fractionUOMField As fractionUOM

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Property and enum type share a name, hence the Global-qualified blank check below.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property fractionUOM() As fractionUOM
        Get
            Return fractionUOMField
        End Get
        Set(ByVal value As fractionUOM)
            fractionUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Written only when the fraction unit is not blank. Assignments are ignored.
    ''' </summary>
    <XmlIgnore()> _
    Public Property fractionUOMSpecified() As Boolean
        Get
            Return Not (fractionUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.fractionUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' A single optional decimal measurement, used as the base of the sample analysis results.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class MeasurementDetailsDataType6

    Private measureValueField As Decimal

    ''' <summary>
    ''' Stored flag that defaults to False. It must be set for MeasureValue to appear, even when the
    ''' value is non-zero.
    ''' </summary>
    Private measureValueFieldSpecified As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Setting 0.75 without also setting MeasureValueSpecified to True writes nothing for this
    ''' element.
    ''' </summary>
    Public Property MeasureValue() As Decimal
        Get
            Return measureValueField
        End Get
        Set(ByVal value As Decimal)
            measureValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Set to True by the serializer when MeasureValue is present in the input. Callers set it
    ''' before writing.
    ''' </summary>
    <XmlIgnore()> _
    Public Property MeasureValueSpecified() As Boolean
        Get
            Return measureValueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            measureValueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Unit-level Tier 4 record: a slipstream indicator, per-quarter fuel details, operating hours,
''' non-biogenic, biogenic and CEMS-measured CO2, methodology start and end dates, and details for
''' the biogenic portion. Only the quarter list starts out created; every other reference is Nothing
''' and left out until it is assigned.
''' </summary>
<Serializable(), _
 GeneratedCode("xsd", "2.0.50727.3038"), _
 DesignerCategory("code"), _
 DebuggerStepThrough(), _
 XmlType([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataType

    Private slipStreamIndicatorField As UnitTier4DetailsDataTypeSlipStreamIndicator

    Private tier4QuarterFuelDetailsField As List(Of Tier4QuarterFuelDetailsDataType)

    Private totalSourceOperatingHoursField As UnitTier4DetailsDataTypeTotalSourceOperatingHours

    Private operatingHoursDetailsField As OperatingHoursDetailsDataType

    Private cO2EmissionsNonBiogenicField As UnitTier4DetailsDataTypeCO2EmissionsNonBiogenic

    Private cO2EmissionsBiogenicField As UnitTier4DetailsDataTypeCO2EmissionsBiogenic

    Private annualCO2EmissionsMeasuredByCEMSField As UnitTier4DetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS

    Private tierMethodologyStartDateField As TierMethodologyStartDate

    Private tierMethodologyEndDateField As TierMethodologyEndDate

    Private biogenicPortionDetailsField As ASTMD7D6DataTypeDetailsDataType

    ''' <summary>
    ''' Creates the quarter list so that items can be added without a Nothing check. No other member
    ''' is created here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        tier4QuarterFuelDetailsField = New List(Of Tier4QuarterFuelDetailsDataType)()
    End Sub

    Public Property SlipStreamIndicator() As UnitTier4DetailsDataTypeSlipStreamIndicator
        Get
            Return slipStreamIndicatorField
        End Get
        Set(ByVal value As UnitTier4DetailsDataTypeSlipStreamIndicator)
            slipStreamIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' Each item is written as its own Tier4QuarterFuelDetails element with no enclosing list
    ''' element, so four quarters give four sibling elements.
    ''' </summary>
    <XmlElement("Tier4QuarterFuelDetails")> _
    Public Property Tier4QuarterFuelDetails() As List(Of Tier4QuarterFuelDetailsDataType)
        Get
            Return tier4QuarterFuelDetailsField
        End Get
        Set(ByVal value As List(Of Tier4QuarterFuelDetailsDataType))
            tier4QuarterFuelDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' Object that holds the total operating hours. When it is Nothing, the element is omitted.
    ''' </summary>
    Public Property TotalSourceOperatingHours() As UnitTier4DetailsDataTypeTotalSourceOperatingHours
        Get
            Return totalSourceOperatingHoursField
        End Get
        Set(ByVal value As UnitTier4DetailsDataTypeTotalSourceOperatingHours)
            totalSourceOperatingHoursField = value
        End Set
    End Property

    Public Property OperatingHoursDetails() As OperatingHoursDetailsDataType
        Get
            Return operatingHoursDetailsField
        End Get
        Set(ByVal value As OperatingHoursDetailsDataType)
            operatingHoursDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' Non-biogenic and biogenic CO2 are separate child objects. Filling one does not derive or
    ''' check the other.
    ''' </summary>
    Public Property CO2EmissionsNonBiogenic() As UnitTier4DetailsDataTypeCO2EmissionsNonBiogenic
        Get
            Return cO2EmissionsNonBiogenicField
        End Get
        Set(ByVal value As UnitTier4DetailsDataTypeCO2EmissionsNonBiogenic)
            cO2EmissionsNonBiogenicField = value
        End Set
    End Property

    Public Property CO2EmissionsBiogenic() As UnitTier4DetailsDataTypeCO2EmissionsBiogenic
        Get
            Return cO2EmissionsBiogenicField
        End Get
        Set(ByVal value As UnitTier4DetailsDataTypeCO2EmissionsBiogenic)
            cO2EmissionsBiogenicField = value
        End Set
    End Property

    Public Property AnnualCO2EmissionsMeasuredByCEMS() As UnitTier4DetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS
        Get
            Return annualCO2EmissionsMeasuredByCEMSField
        End Get
        Set(ByVal value As UnitTier4DetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS)
            annualCO2EmissionsMeasuredByCEMSField = value
        End Set
    End Property

    ''' <summary>
    ''' Start and end dates are independent references, and nothing here checks that the start falls
    ''' before the end.
    ''' </summary>
    Public Property TierMethodologyStartDate() As TierMethodologyStartDate
        Get
            Return tierMethodologyStartDateField
        End Get
        Set(ByVal value As TierMethodologyStartDate)
            tierMethodologyStartDateField = value
        End Set
    End Property

    Public Property TierMethodologyEndDate() As TierMethodologyEndDate
        Get
            Return tierMethodologyEndDateField
        End Get
        Set(ByVal value As TierMethodologyEndDate)
            tierMethodologyEndDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Details for the biogenic portion. Like the other single references, it is omitted while
    ''' Nothing.
    ''' </summary>
    Public Property BiogenicPortionDetails() As ASTMD7D6DataTypeDetailsDataType
        Get
            Return biogenicPortionDetailsField
        End Get
        Set(ByVal value As ASTMD7D6DataTypeDetailsDataType)
            biogenicPortionDetailsField = value
        End Set
    End Property
End Class
