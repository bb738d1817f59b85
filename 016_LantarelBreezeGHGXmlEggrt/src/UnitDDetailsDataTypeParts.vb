Imports System.Xml.Serialization

''' <summary>
''' Name, description and type of a subpart D unit. UnitIdentification is the same element under the
''' name UnitDDetailsDataType gives it.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitIdentificationDetailsDataType

    ''' <summary>
    ''' Plain string; when the element is missing it stays Nothing.
    ''' </summary>
    Private unitNameField As String

    Private unitDescriptionField As String

    ''' <summary>
    ''' Filled by the constructor, so it is not Nothing on a new instance.
    ''' </summary>
    Private unitTypeField As UnitIdentificationDetailsDataTypeUnitType

    ''' <summary>
    ''' Creating the wrapper here lets code read UnitType.Value on a new instance without a Nothing
    ''' check. The XmlSerializer also uses this constructor, so an instance read from XML without a
    ''' UnitType element still holds a wrapper with the enum's default value, and writing it back
    ''' then emits a UnitType element too.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.unitTypeField = New UnitIdentificationDetailsDataTypeUnitType()
    End Sub

    ''' <summary>
    ''' No XmlElement attribute, so the XML element takes the property's name; the same holds for
    ''' UnitDescription and UnitType.
    ''' </summary>
    Public Property UnitName() As String
        Get
            Return Me.unitNameField
        End Get
        Set(ByVal value As String)
            Me.unitNameField = value
        End Set
    End Property

    Public Property UnitDescription() As String
        Get
            Return Me.unitDescriptionField
        End Get
        Set(ByVal value As String)
            Me.unitDescriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing here removes the wrapper, and the UnitType element is then left out when
    ''' writing.
    ''' </summary>
    Public Property UnitType() As UnitIdentificationDetailsDataTypeUnitType
        Get
            Return Me.unitTypeField
        End Get
        Set(ByVal value As UnitIdentificationDetailsDataTypeUnitType)
            Me.unitTypeField = value
        End Set
    End Property
End Class

''' <summary>
''' AnonymousType:=True maps the class to the type declared inline on its element, not to a named
''' schema type; its one value is the element's text.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitIdentificationDetailsDataTypeUnitType

    Private valueField As UnitType

    ''' <summary>
    ''' XmlText writes the enum as the text content of the enclosing element instead of as a child
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As UnitType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As UnitType)
            Me.valueField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitIdentification
    Inherits UnitIdentificationDetailsDataType
End Class

''' <summary>
''' Same wrapper pattern as the unit type: the Part75MethodologyList value is the text of its
''' element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypePart75Methodology

    Private valueField As Part75MethodologyList

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Part75MethodologyList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Part75MethodologyList)
            Me.valueField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeTierMethodologyStartDate

    Private valueField As Date

    ''' <summary>
    ''' DataType "date" reads and writes only the calendar date, as yyyy-MM-dd. Any time of day is
    ''' dropped on writing, and a value read back is at midnight.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")> _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Date)
            Me.valueField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeTierMethodologyEndDate

    Private valueField As Date

    ''' <summary>
    ''' Same date-only mapping as the start date.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")> _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Date)
            Me.valueField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeIsAcidRainProgramIndicator

    ''' <summary>
    ''' The IndicatorDataType value is written as the element's text, through XmlText.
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
''' Adds a massUOM XML attribute to the members inherited from CalculatedDetailsDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationShortTons
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Nothing sets this on construction, so it keeps the enum's default value until assigned.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Written as an attribute of the element, not as a child element.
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
    ''' The XmlSerializer pairs a Boolean named massUOMSpecified with massUOM: when it is False the
    ''' massUOM attribute is not written. XmlIgnore keeps this property from being serialized
    ''' itself.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Derived from the value: blank gives False and no attribute, while MetricTons gives
            ' True. The empty setter discards what the serializer assigns on reading, so only
            ' massUOM decides.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Same attribute pattern as the short-tons class; only its XML type differs.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationMetricTons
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
            ' As for short tons, the attribute is omitted while massUOM is blank.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Same massUOM attribute pattern, for the biomass CO2 element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitDDetailsDataTypeAnnualCO2EmissionsAllBiomassFuelsCombined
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
            ' A blank unit again means no massUOM attribute in the output.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Appendix G Equation G-1 details of a subpart D unit. It has no members because nothing in the program reads or sets its content.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class AppendixGEquationG1DataType
End Class

''' <summary>
''' Appendix G Equation G-4 details of a subpart D unit: the same substituted operating hours as
''' the Appendix D and G method of a subpart C unit.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class AppendixGEquationG4DataType
    Inherits AppendixDGMethodDetailsDataType
End Class
