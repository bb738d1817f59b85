' Gives the EquationC3C8 inputs an XML shape for XmlSerializer: one outer type plus three
' value-with-unit types for fuel quantity, carbon content and high heat value. The outer type's
' properties become child elements named after the properties. Each nested value is an element
' whose text is a Decimal and whose UOM attribute is an enum. Three optional Boolean switches are
' Nullable with a Specified partner, so Nothing means the element is absent rather than false.
' EquationC2b monthly inputs sit in a list that the constructor creates empty.
Imports System.Xml.Serialization

''' <summary>
''' A named schema type in the ghg namespace, unlike the anonymous value types that follow, so other
''' types can declare it as their content. DebuggerStepThrough makes the debugger step over these
''' plain accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC3C8InputsType

    ''' <summary>
    ''' If this is Nothing, XmlSerializer skips the FuelQuantity element on write; when that element
    ''' is absent on read, it stays Nothing.
    ''' </summary>
    Private fuelQuantityField As EquationC3C8InputsTypeFuelQuantity

    ''' <summary>
    ''' Has three states: Nothing leaves the element out, while True or False writes it with that
    ''' value. useDefaultHHVField and useDefaultCh4EfField follow the same rule.
    ''' </summary>
    Private useUserCarbonContentField As System.Nullable(Of Boolean)

    Private carbonContentField As EquationC3C8InputsTypeCarbonContent

    Private useDefaultHHVField As System.Nullable(Of Boolean)

    Private highHeatValueField As EquationC3C8InputsTypeHighHeatValue

    Private useDefaultCh4EfField As System.Nullable(Of Boolean)

    ''' <summary>
    ''' The setter stores the caller's list object itself, so later changes made through that
    ''' reference show up here too.
    ''' </summary>
    Private equationC2bInputsField As System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)

    ''' <summary>
    ''' Creating the list up front lets a new instance take Add calls at once, and it then
    ''' serializes as an empty EquationC2bInputs wrapper rather than no element.
    ''' </summary>
    Public Sub New()
        Me.equationC2bInputsField = New System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)()
    End Sub

    Public Property FuelQuantity() As EquationC3C8InputsTypeFuelQuantity
        Get
            Return Me.fuelQuantityField
        End Get
        Set(ByVal value As EquationC3C8InputsTypeFuelQuantity)
            Me.fuelQuantityField = value
        End Set
    End Property

    Public Property UseUserCarbonContent() As System.Nullable(Of Boolean)
        Get
            Return Me.useUserCarbonContentField
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            Me.useUserCarbonContentField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer writes UseUserCarbonContent only when this returns True, that is, when the
    ''' nullable has a value. XmlIgnore keeps the flag itself out of the XML, and EditorBrowsable
    ''' Never hides it from IntelliSense.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseUserCarbonContentSpecified() As Boolean
        Get
            ' The setter is empty because the answer always follows from HasValue. On read, the
            ' serializer assigns the nullable property directly, so nothing needs recording here.
            Return Me.useUserCarbonContentField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property CarbonContent() As EquationC3C8InputsTypeCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set(ByVal value As EquationC3C8InputsTypeCarbonContent)
            Me.carbonContentField = value
        End Set
    End Property

    Public Property UseDefaultHHV() As System.Nullable(Of Boolean)
        Get
            Return Me.useDefaultHHVField
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            Me.useDefaultHHVField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseDefaultHHVSpecified() As Boolean
        Get
            ' UseDefaultHHV follows the same rule: Nothing drops the element, but False is still
            ' written.
            Return Me.useDefaultHHVField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property HighHeatValue() As EquationC3C8InputsTypeHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set(ByVal value As EquationC3C8InputsTypeHighHeatValue)
            Me.highHeatValueField = value
        End Set
    End Property

    Public Property UseDefaultCh4Ef() As System.Nullable(Of Boolean)
        Get
            Return Me.useDefaultCh4EfField
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            Me.useDefaultCh4EfField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseDefaultCh4EfSpecified() As Boolean
        Get
            ' UseDefaultCh4Ef follows the same rule; the EquationC4C8 and EquationC5C8 input types
            ' shown alongside have no such switch.
            Return Me.useDefaultCh4EfField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Written as an EquationC2bInputs wrapper with one EquationC2bMonthlyInputs child per entry.
    ''' IsNullable False makes the serializer skip Nothing entries instead of writing nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("EquationC2bMonthlyInputs", IsNullable:=False)> _
    Public Property EquationC2bInputs() As System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)
        Get
            Return Me.equationC2bInputsField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs))
            Me.equationC2bInputsField = value
        End Set
    End Property
End Class

''' <summary>
''' A quantity measured in FuelQuantitySolidUOM units. AnonymousType marks it as an inline schema
''' type that only appears as the FuelQuantity child of its parent.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC3C8InputsTypeFuelQuantity

    Private uOMField As FuelQuantitySolidUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As FuelQuantitySolidUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As FuelQuantitySolidUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' The UOM attribute is written only when the unit differs from blank; assignments here
            ' are ignored.
            Return Me.uOMField <> FuelQuantitySolidUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Becomes the element's text. A Decimal has no unset state, so a value never assigned is
    ''' written as 0.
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
''' A carbon-content pair in FuelCarbonContentUOM units, with the same attribute-plus-text shape as
''' the quantity type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC3C8InputsTypeCarbonContent

    Private uOMField As FuelCarbonContentUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As FuelCarbonContentUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As FuelCarbonContentUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' A blank unit suppresses the attribute, exactly as for FuelQuantity.
            Return Me.uOMField <> FuelCarbonContentUOM.blank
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

''' <summary>
''' A high-heat-value pair in HighHeatValueUOM units. No code here ties it to UseDefaultHHV; the
''' switch and this value are stored and written independently.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC3C8InputsTypeHighHeatValue

    Private uOMField As HighHeatValueUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As HighHeatValueUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As HighHeatValueUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' Blank here also removes the UOM attribute from the output.
            Return Me.uOMField <> HighHeatValueUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' A Decimal with no nullable wrapper, so this text is present whenever the
            ' HighHeatValue element is.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class
