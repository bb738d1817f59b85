Imports System.Xml.Serialization

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeFuelType

    Private valueField As SPCFuelList

    ''' <summary>
    ''' XmlText puts the enum's XML name as the element's content, so the fuel type is written with
    ''' no child element.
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

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeOtherFuelName

    Private valueField As String

    ''' <summary>
    ''' The free-text fuel name becomes the element's text content as given; nothing here checks or
    ''' trims it.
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

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeBlendFuelName

    Private valueField As String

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

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeOtherBlendFuelType

    Private valueField As OtherBlendFuelList

    ''' <summary>
    ''' Like the fuel type above, the blend fuel type is written as the element's text in its enum
    ''' XML form.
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
''' Adds a massUOM attribute to the calculated-details content it inherits from
''' CalculatedDetailsDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeCH4EmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    Private massUOMField As massUOM

    ''' <summary>
    ''' The property shares its name with its enum type, so inside this class a bare massUOM means
    ''' the property; that is why the Specified getter names the enum with its full Global path.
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
    ''' XmlSerializer checks a public Boolean named after a member with "Specified" to decide
    ''' whether to write that member; here the value is derived from massUOM, so the attribute is
    ''' left out whenever the unit is blank.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, massUOM = blank gives False and no massUOM attribute, while any other
            ' unit gives True and the attribute is written.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' The same shape as the CH4 class above: the same inherited content, the same massUOM attribute
''' and the same Specified rule.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ElectricityFuelDetailsDataTypeN2OEmissionsCO2Equivalent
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
            ' As in the CH4 class, the attribute is written only when massUOM is not blank.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class
