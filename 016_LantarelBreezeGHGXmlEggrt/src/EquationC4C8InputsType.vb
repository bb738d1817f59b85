' Gives the EquationC4C8 inputs an XML shape for XmlSerializer. An outer type holds a liquid fuel
' quantity, a carbon content, a high heat value, two optional Boolean switches and a list of
' EquationC2b monthly inputs. Each measured value is a small anonymous type written as an element
' with Decimal text and a UOM attribute, and the attribute is dropped when the unit is blank. The
' switches are nullable, so an unset switch leaves its element out instead of writing false. The
' outer type matches the EquationC3C8 one except for liquid units and having no UseDefaultCh4Ef
' switch.
Imports System.Xml.Serialization

''' <summary>
''' A named type in the ghg namespace, so it can be one of the element choices of a parent's
''' Object-typed member. Serializable allows formatter-based copying of its fields.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC4C8InputsType

    ''' <summary>
    ''' Nothing here omits the FuelQuantity element on write.
    ''' </summary>
    Private fuelQuantityField As EquationC4C8InputsTypeFuelQuantity

    ''' <summary>
    ''' Nothing, True and False are three separate states; only Nothing removes the element.
    ''' useDefaultHHVField works the same way.
    ''' </summary>
    Private useUserCarbonContentField As System.Nullable(Of Boolean)

    Private carbonContentField As EquationC4C8InputsTypeCarbonContent

    Private useDefaultHHVField As System.Nullable(Of Boolean)

    Private highHeatValueField As EquationC4C8InputsTypeHighHeatValue

    ''' <summary>
    ''' The setter keeps the reference it is given, so the list is shared with whoever passed it in.
    ''' </summary>
    Private equationC2bInputsField As System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)

    ''' <summary>
    ''' Starting with an empty list means callers can add monthly entries without a null check.
    ''' Assigning Nothing through the setter brings the null case back.
    ''' </summary>
    Public Sub New()
        Me.equationC2bInputsField = New System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)()
    End Sub

    Public Property FuelQuantity() As EquationC4C8InputsTypeFuelQuantity
        Get
            Return Me.fuelQuantityField
        End Get
        Set(ByVal value As EquationC4C8InputsTypeFuelQuantity)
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
    ''' The serializer's companion flag: it reports HasValue, so UseUserCarbonContent appears in the
    ''' XML only when a value is set. The empty setter ignores the serializer's assignment on read.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseUserCarbonContentSpecified() As Boolean
        Get
            Return Me.useUserCarbonContentField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property CarbonContent() As EquationC4C8InputsTypeCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set(ByVal value As EquationC4C8InputsTypeCarbonContent)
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

    ''' <summary>
    ''' Same pattern for UseDefaultHHV. An explicit False is written, while Nothing leaves the
    ''' element out.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseDefaultHHVSpecified() As Boolean
        Get
            Return Me.useDefaultHHVField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property HighHeatValue() As EquationC4C8InputsTypeHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set(ByVal value As EquationC4C8InputsTypeHighHeatValue)
            Me.highHeatValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Each list entry becomes an EquationC2bMonthlyInputs element inside an EquationC2bInputs
    ''' wrapper. Entries that are Nothing are skipped because IsNullable is False.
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
''' A fuel quantity in FuelQuantityLiquidUOM units. This is where the C4C8 inputs differ from the
''' solid-unit C3C8 quantity.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC4C8InputsTypeFuelQuantity

    Private uOMField As FuelQuantityLiquidUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As FuelQuantityLiquidUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As FuelQuantityLiquidUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' Reports True for any unit except blank. Only then does the UOM attribute appear, and
            ' setting this property changes nothing.
            Return Me.uOMField <> FuelQuantityLiquidUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' The element text. Because Decimal has no null state, an unassigned quantity writes
            ' 0.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' A carbon content in FuelCarbonContentUOM units, the same unit enum the other input types use.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC4C8InputsTypeCarbonContent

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
            ' A blank unit leaves only the Decimal text on the element.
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
''' A high heat value in HighHeatValueUOM units. It is stored and written whatever UseDefaultHHV
''' holds.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC4C8InputsTypeHighHeatValue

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
            ' Blank suppresses the attribute; any other unit is written.
            Return Me.uOMField <> HighHeatValueUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' Always present as text whenever the HighHeatValue element itself is written.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class
