' Holds one boiler-heat figure for XmlSerializer in the ghg schema namespace. The Decimal becomes
' the element's text and the unit becomes a UOM attribute. Before writing that attribute, the
' serializer asks UOMSpecified, so a unit left at blank gives an element with text only.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC2cC9bInputsTypeBoilerHeat

    Private uOMField As BoilerHeatUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As BoilerHeatUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As BoilerHeatUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' Specified is worked out from the unit, not stored. The empty setter therefore throws
            ' away whatever the serializer assigns while reading.
            Return Me.uOMField <> BoilerHeatUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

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
