Imports System.Xml.Serialization

''' <summary>
''' Wrapper whose IndicatorDataType value is the text of its element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataTypeSlipStreamIndicator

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

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataTypeTotalSourceOperatingHours

    ''' <summary>
    ''' Kept as a String because the XmlSerializer maps xsd integer, which has no size limit, to
    ''' String. A missing element stays Nothing rather than 0, and any numeric use has to convert
    ''' the text first.
    ''' </summary>
    Private valueField As String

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
''' Adds a massUOM XML attribute to the members inherited from CalculatedDetailsDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataTypeCO2EmissionsNonBiogenic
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

    ''' <summary>
    ''' The serializer writes massUOM only while this returns True, and XmlIgnore keeps this flag
    ''' out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Derived only from the value: blank gives False, so the attribute is left out; any
            ' other unit gives True. The empty setter discards the value the serializer assigns on
            ' reading.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Separate from the non-biogenic class although its members are the same, since each element has
''' its own anonymous schema type.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataTypeCO2EmissionsBiogenic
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

    ''' <summary>
    ''' Same rule as for non-biogenic CO2: no attribute while massUOM is blank.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Same massUOM attribute pattern again, here for the CO2 measured by CEMS.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitTier4DetailsDataTypeAnnualCO2EmissionsMeasuredByCEMS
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

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' The setter ignores its argument, so a massUOMSpecified read from XML cannot switch
            ' the attribute on or off.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' One quarter of a Tier 4 unit. It has no members because nothing in the program reads or sets its content.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier4QuarterFuelDetailsDataType
End Class

''' <summary>
''' Biogenic portion details of a Tier 4 unit. It has no members because nothing in the program reads or sets its content.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ASTMD7D6DataTypeDetailsDataType
End Class
