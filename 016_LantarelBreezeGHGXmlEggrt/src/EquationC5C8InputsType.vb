' Gives the EquationC5C8 inputs an XML shape for XmlSerializer. An outer type holds a gas fuel
' quantity, a carbon content, a molecular weight, a high heat value, three optional Boolean
' switches and a list of EquationC2b monthly inputs. Each measured value is an anonymous element
' type with Decimal text and a UOM attribute that is left out when the unit is blank. Each switch
' is a nullable Boolean whose Specified partner reports HasValue, so an unset switch omits its
' element. Compared with the EquationC3C8 and EquationC4C8 inputs, it adds the molecular-weight
' pair and its UseUserMolecularWeight switch and uses gas units.
Imports System.Xml.Serialization

''' <summary>
''' A named schema type in the ghg namespace that a parent can hold through an Object member.
''' DebuggerStepThrough keeps the debugger out of these accessors.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC5C8InputsType

    ''' <summary>
    ''' Nothing omits the FuelQuantity element, and an absent element reads back as Nothing.
    ''' </summary>
    Private fuelQuantityField As EquationC5C8InputsTypeFuelQuantity

    ''' <summary>
    ''' Nothing means the element is left out; False is written as an explicit false.
    ''' useUserMolecularWeightField and useDefaultHHVField follow the same rule.
    ''' </summary>
    Private useUserCarbonContentField As System.Nullable(Of Boolean)

    Private carbonContentField As EquationC5C8InputsTypeCarbonContent

    Private useUserMolecularWeightField As System.Nullable(Of Boolean)

    ''' <summary>
    ''' The molecular weight is held separately from its switch, so either can be set without the
    ''' other.
    ''' </summary>
    Private molecularWeightField As EquationC5C8InputsTypeMolecularWeight

    Private useDefaultHHVField As System.Nullable(Of Boolean)

    Private highHeatValueField As EquationC5C8InputsTypeHighHeatValue

    ''' <summary>
    ''' The setter stores the caller's list reference unchanged, so both sides see the same entries.
    ''' </summary>
    Private equationC2bInputsField As System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)

    ''' <summary>
    ''' The empty list gives a new instance a usable collection. It serializes as an empty
    ''' EquationC2bInputs wrapper until entries are added.
    ''' </summary>
    Public Sub New()
        Me.equationC2bInputsField = New System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)()
    End Sub

    Public Property FuelQuantity() As EquationC5C8InputsTypeFuelQuantity
        Get
            Return Me.fuelQuantityField
        End Get
        Set(ByVal value As EquationC5C8InputsTypeFuelQuantity)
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
    ''' XmlSerializer writes UseUserCarbonContent only when this is True, that is, when the nullable
    ''' has a value. XmlIgnore keeps the flag out of the XML, and EditorBrowsable Never hides it
    ''' from IntelliSense.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseUserCarbonContentSpecified() As Boolean
        Get
            ' Derived, not stored: the empty setter discards the value the serializer assigns
            ' while reading.
            Return Me.useUserCarbonContentField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property CarbonContent() As EquationC5C8InputsTypeCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set(ByVal value As EquationC5C8InputsTypeCarbonContent)
            Me.carbonContentField = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other switches, this is stored independently of MolecularWeight; nothing in the
    ''' class ties the two together.
    ''' </summary>
    Public Property UseUserMolecularWeight() As System.Nullable(Of Boolean)
        Get
            Return Me.useUserMolecularWeightField
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            Me.useUserMolecularWeightField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns HasValue, so an unset UseUserMolecularWeight produces no element. Setting this
    ''' property has no effect.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseUserMolecularWeightSpecified() As Boolean
        Get
            Return Me.useUserMolecularWeightField.HasValue
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property MolecularWeight() As EquationC5C8InputsTypeMolecularWeight
        Get
            Return Me.molecularWeightField
        End Get
        Set(ByVal value As EquationC5C8InputsTypeMolecularWeight)
            Me.molecularWeightField = value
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
    ''' Same rule for UseDefaultHHV: only Nothing omits the element.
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

    Public Property HighHeatValue() As EquationC5C8InputsTypeHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set(ByVal value As EquationC5C8InputsTypeHighHeatValue)
            Me.highHeatValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized as an EquationC2bInputs wrapper with one EquationC2bMonthlyInputs child per
    ''' entry. IsNullable False makes Nothing entries drop out instead of becoming nil elements.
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
''' A gas quantity in FuelQuantityGasUOM units, in contrast to the solid and liquid quantity types
''' used by the other input types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC5C8InputsTypeFuelQuantity

    Private uOMField As FuelQuantityGasUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As FuelQuantityGasUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As FuelQuantityGasUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' The UOM attribute is written only for a unit other than blank, and the setter
            ' ignores assignments.
            Return Me.uOMField <> FuelQuantityGasUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' Element text. As a Decimal it cannot be unset, so an unassigned quantity is written
            ' as 0.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' A carbon-content pair in FuelCarbonContentUOM units, the same enum the EquationC3C8 and
''' EquationC4C8 carbon types use.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC5C8InputsTypeCarbonContent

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
            ' A blank unit leaves the element with text only.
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
''' A molecular-weight pair in MolecularWeightUOM units, which only this input type has. Like the
''' other pairs, it has a UOM attribute and Decimal text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC5C8InputsTypeMolecularWeight

    Private uOMField As MolecularWeightUOM

    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UOM() As MolecularWeightUOM
        Get
            Return Me.uOMField
        End Get
        Set(ByVal value As MolecularWeightUOM)
            Me.uOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UOMSpecified() As Boolean
        Get
            ' The attribute is omitted when the unit is blank, whatever the Decimal holds.
            Return Me.uOMField <> MolecularWeightUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' Written as the MolecularWeight element's text. A value of 0 is written, not omitted.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' A high-heat-value pair in HighHeatValueUOM units. It is written whenever HighHeatValue is not
''' Nothing, independent of UseDefaultHHV.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class EquationC5C8InputsTypeHighHeatValue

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
            ' Blank suppresses the UOM attribute, the same as the other pairs in this file.
            Return Me.uOMField <> HighHeatValueUOM.blank
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            ' No nullable wrapper here, so the text is always present on the element.
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class
