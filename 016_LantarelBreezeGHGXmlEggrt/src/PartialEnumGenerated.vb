' Defines the fixed value lists that the GHG report's XML uses, each mapped to the exact text of
' the schema's enumerations in the ghg namespace, so that XmlSerializer can turn element text into
' enum values and back. Where an XmlEnumAttribute is present, the serializer reads and writes its
' string instead of the member name. Several lists begin with a blank member mapped to the empty
' string, so an empty element still maps to a value. Option Strict On turns off implicit narrowing
' and late binding, so conversions between these enums and integers or strings must be written
' out.
Option Explicit On
Option Strict On



''' <summary>
''' The units are written with their slashes and spaces, which member names can't hold. For example,
''' mmBtugallon is written as "mmBtu/gallon".
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum HighHeatValueUOM
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/short ton")> _
    mmBtushortton
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/gallon")> _
    mmBtugallon
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/scf")> _
    mmBtuscf
End Enum

''' <summary>
''' Y and N have no XmlEnumAttribute, so their member names are also their XML text.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum IndicatorDataType
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    Y

    '''<remarks/>
    N
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Y")> Yes = Y
    ''' <summary>
    ''' Yes has the same value as Y, and No has the same value as N. A comparison against either
    ''' spelling therefore matches the same stored value.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("N")> No = N
End Enum

''' <summary>
''' IncludeInSchema:=False keeps this type out of the generated schema. Its member names match the
''' person-name element names FirstName, IndividualFullName, LastName and MiddleName.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg", _
     IncludeInSchema:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum ItemsChoiceType
    '''<remarks/>
    FirstName

    '''<remarks/>
    IndividualFullName

    '''<remarks/>
    LastName

    '''<remarks/>
    MiddleName
End Enum



''' <summary>
''' An unset field of this type holds 0, which is blank, so it is written as empty text.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MMBtuPerYearUOM
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/year")> _
    mmBtuyear
End Enum

''' <summary>
''' The mmBtu member has no attribute, so its XML text is its own name, "mmBtu".
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MMBtuUOM
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    mmBtu
End Enum

''' <summary>
''' An identifier can't start with a digit or contain a dot. The numeric texts therefore become Item
''' plus their digits, for example "836.6" becomes Item8366.
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MVCList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("836.6")> _
    Item8366

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("849.5")> _
    Item8495
End Enum


''' <summary>
''' Only two values exist: empty text or "pounds steam".
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MassOfSteamUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("pounds steam")> _
    poundssteam
End Enum


''' <summary>
''' Text is matched exactly, including the trailing space in "estimate based on a related parameter
''' ". Input without that space won't map to estimatebasedonarelatedparameter.
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MissingDataMethodList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("secondary mass measurement")> _
    secondarymassmeasurement

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("estimate based on a related parameter ")> _
    estimatebasedonarelatedparameter

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other (specify)")> _
    Otherspecify
End Enum

''' <summary>
''' Only two values exist: empty text or "kg/kg-mole".
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MolecularWeightUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kg/kg-mole")> _
    kgkgmole
End Enum


''' <summary>
''' This list has no blank member, so an unset field holds January, the member at value 0. The
''' member names are the XML text.
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum MonthNameList

    '''<remarks/>
    January

    '''<remarks/>
    February

    '''<remarks/>
    March

    '''<remarks/>
    April

    '''<remarks/>
    May

    '''<remarks/>
    June

    '''<remarks/>
    July

    '''<remarks/>
    August

    '''<remarks/>
    September

    '''<remarks/>
    October

    '''<remarks/>
    November

    '''<remarks/>
    December
End Enum

''' <summary>
''' The XmlRootAttribute lets a value be serialized on its own as a top-level NAICSPrimaryIndicator
''' element. An unset value defaults to Primary.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlRootAttribute("NAICSPrimaryIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Enum NAICSPrimaryIndicatorDataType
    '''<remarks/>
    Primary

    '''<remarks/>
    Secondary

    '''<remarks/>
    Unknown
End Enum



''' <summary>
''' The parenthesized texts such as "Blend (liquid)" can't be identifiers, so their members drop the
''' spaces and parentheses.
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum OtherBlendFuelList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other (gas)")> _
    Othergas

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other (liquid)")> _
    Otherliquid

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other (solid)")> _
    Othersolid

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Blend (gas)")> _
    Blendgas

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Blend (liquid)")> _
    Blendliquid

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Blend (solid)")> _
    Blendsolid
End Enum
