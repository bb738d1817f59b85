' Models the inputs for one fuel stream in XmlSerializer form: a fuel quantity, a flag for a
' user-supplied heat value, and one choice element. That choice is either a single HighHeatValue
' or an EquationC2bInputs block of monthly readings. Each monthly reading pairs a MonthNameList
' month with a Values group of fuel combusted, carbon content, high heat value and molecular
' weight; each of these is a measurement whose unit goes in a UOM attribute and whose amount is
' element text. Enum-typed units are dropped from the output when blank, and the optional CH4 flag
' is dropped when it has no value. Only the fuel quantity and the monthly list are created in
' constructors; every other child stays Nothing, and is left out of the XML, until a caller
' assigns it.
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2aC9aInputsType
    
    ''' <summary>
    ''' Always present on a new object, because the constructor creates it.
    ''' </summary>
    Private fuelQuantityField As EquationC2aC9aInputsTypeFuelQuantity
    
    ''' <summary>
    ''' A plain Boolean, so it is always written, as false when never set. Unlike UseDefaultCh4Ef,
    ''' it has no Specified companion.
    ''' </summary>
    Private useUserHHVField As Boolean
    
    ''' <summary>
    ''' Holds whichever choice element was read or will be written; its runtime type picks the
    ''' element name through the attributes on Item.
    ''' </summary>
    Private itemField As Object
    
    Private useDefaultCh4EfField As System.Nullable(Of Boolean)
    
    Public Sub New()
        MyBase.New
        Me.fuelQuantityField = New EquationC2aC9aInputsTypeFuelQuantity
    End Sub
    
    Public Property FuelQuantity() As EquationC2aC9aInputsTypeFuelQuantity
        Get
            Return Me.fuelQuantityField
        End Get
        Set
            Me.fuelQuantityField = value
        End Set
    End Property
    
    Public Property UseUserHHV() As Boolean
        Get
            Return Me.useUserHHVField
        End Get
        Set
            Me.useUserHHVField = value
        End Set
    End Property
    
    ''' <summary>
    ''' On write, an EquationC2aC9aInputsTypeHighHeatValue instance is emitted as a HighHeatValue
    ''' element and an EquationC2bInputsType instance as EquationC2bInputs. On read, whichever of
    ''' those elements appears decides which type is stored here. Nothing writes neither element,
    ''' and a value of any other type has no element name mapped to it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("HighHeatValue", GetType(EquationC2aC9aInputsTypeHighHeatValue)),  _
     System.Xml.Serialization.XmlElementAttribute("EquationC2bInputs", GetType(EquationC2bInputsType))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nullable so that "not given" can be told apart from False; UseDefaultCh4EfSpecified turns
    ''' that difference into presence or absence of the element.
    ''' </summary>
    Public Property UseDefaultCh4Ef() As System.Nullable(Of Boolean)
        Get
            Return Me.useDefaultCh4EfField
        End Get
        Set
            Me.useDefaultCh4EfField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property UseDefaultCh4EfSpecified() As Boolean
        Get
            ' HasValue decides whether XmlSerializer writes UseDefaultCh4Ef at all: Nothing omits
            ' it, while False writes it with the value false. The empty setter keeps
            ' deserialization from overriding this.
            Return Me.useDefaultCh4EfField.HasValue
        End Get
        Set
            'ignore
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2aC9aInputsTypeFuelQuantity
    
    ''' <summary>
    ''' Free text rather than an enum, so any unit string is accepted and there is no blank check;
    ''' Nothing leaves the attribute off.
    ''' </summary>
    Private uOMField As String
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As String
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Serialized as the FuelQuantity text, always present because a Decimal cannot be Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsType
    
    ''' <summary>
    ''' Holds one entry per monthly reading.
    ''' </summary>
    Private equationC2bMonthlyInputsField As Global.System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)
    
    Public Sub New()
        MyBase.New
        ' Starting with an empty list lets callers add readings right away; an empty list writes
        ' no EquationC2bMonthlyInputs elements.
        Me.equationC2bMonthlyInputsField = New Global.System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)
    End Sub
    
    ''' <summary>
    ''' On a list, this attribute makes each item a repeated EquationC2bMonthlyInputs element
    ''' directly inside EquationC2bInputs, with no extra wrapper. Three months of data give three
    ''' sibling elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EquationC2bMonthlyInputs")>  _
    Public Property EquationC2bMonthlyInputs() As Global.System.Collections.Generic.List(Of EquationC2bInputsTypeEquationC2bMonthlyInputs)
        Get
            Return Me.equationC2bMonthlyInputsField
        End Get
        Set
            Me.equationC2bMonthlyInputsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputs
    
    ''' <summary>
    ''' The enum value is written as the Month element; it has no Specified companion, so it is
    ''' written for every entry.
    ''' </summary>
    Private monthField As MonthNameList
    
    ''' <summary>
    ''' Not created by the constructor, so a monthly entry whose Values was never assigned writes
    ''' only its Month.
    ''' </summary>
    Private valuesField As EquationC2bInputsTypeEquationC2bMonthlyInputsValues
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property Month() As MonthNameList
        Get
            Return Me.monthField
        End Get
        Set
            Me.monthField = value
        End Set
    End Property
    
    Public Property Values() As EquationC2bInputsTypeEquationC2bMonthlyInputsValues
        Get
            Return Me.valuesField
        End Get
        Set
            Me.valuesField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputsValues
    
    ''' <summary>
    ''' None of the four measurement fields is created by the constructor. Each one left as Nothing
    ''' is omitted, so a month may carry any subset of them.
    ''' </summary>
    Private fuelCombustedField As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesFuelCombusted
    
    Private carbonContentField As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesCarbonContent
    
    Private highHeatValueField As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesHighHeatValue
    
    Private molecularWeightField As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesMolecularWeight
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property FuelCombusted() As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesFuelCombusted
        Get
            Return Me.fuelCombustedField
        End Get
        Set
            Me.fuelCombustedField = value
        End Set
    End Property
    
    Public Property CarbonContent() As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesCarbonContent
        Get
            Return Me.carbonContentField
        End Get
        Set
            Me.carbonContentField = value
        End Set
    End Property
    
    Public Property HighHeatValue() As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set
            Me.highHeatValueField = value
        End Set
    End Property
    
    Public Property MolecularWeight() As EquationC2bInputsTypeEquationC2bMonthlyInputsValuesMolecularWeight
        Get
            Return Me.molecularWeightField
        End Get
        Set
            Me.molecularWeightField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputsValuesFuelCombusted
    
    Private uOMField As String
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As String
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputsValuesCarbonContent
    
    ''' <summary>
    ''' Enum unit, written as the UOM attribute only when UOMSpecified is true.
    ''' </summary>
    Private uOMField As FuelCarbonContentUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As FuelCarbonContentUOM
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UOMSpecified() As Boolean
        Get
            ' Omits the UOM attribute when the carbon-content unit is FuelCarbonContentUOM.blank,
            ' leaving just the numeric text. The setter is ignored because the flag is computed.
            Return (Me.uOMField <> FuelCarbonContentUOM.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputsValuesHighHeatValue
    
    Private uOMField As HighHeatValueUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As HighHeatValueUOM
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UOMSpecified() As Boolean
        Get
            ' Applies the same rule to the monthly heat value: a blank HighHeatValueUOM leaves the
            ' element with only its number.
            Return (Me.uOMField <> HighHeatValueUOM.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2bInputsTypeEquationC2bMonthlyInputsValuesMolecularWeight
    
    Private uOMField As MolecularWeightUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As MolecularWeightUOM
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UOMSpecified() As Boolean
        Get
            ' A blank MolecularWeightUOM likewise drops the UOM attribute.
            Return (Me.uOMField <> MolecularWeightUOM.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2aC9aInputsTypeHighHeatValue
    
    ''' <summary>
    ''' Target type of the HighHeatValue choice on Item. It shares the HighHeatValueUOM enum with
    ''' the monthly heat value but is a separate class, so one cannot be assigned where the other is
    ''' expected.
    ''' </summary>
    Private uOMField As HighHeatValueUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As HighHeatValueUOM
        Get
            Return Me.uOMField
        End Get
        Set
            Me.uOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UOMSpecified() As Boolean
        Get
            ' Drops the UOM attribute when the unit is HighHeatValueUOM.blank, so a HighHeatValue
            ' with Value 1.028 and a blank unit serializes as its number only.
            Return (Me.uOMField <> HighHeatValueUOM.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class
