' Holds a fuel-quantity input and an optional default-CH4 flag for XmlSerializer. The outer class
' writes a FuelQuantity child element, which puts its unit in a UOM attribute and its amount in
' the element text. The constructor creates the FuelQuantity child up front, so that element is
' always present. UseDefaultCh4Ef is written only once it has a value.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC1C8InputsType
    
    Private fuelQuantityField As EquationC1C8InputsTypeFuelQuantity
    
    Private useDefaultCh4EfField As System.Nullable(Of Boolean)
    
    Public Sub New()
        MyBase.New
        ' Creating the child here lets callers set FuelQuantity.Value without a null check;
        ' assigning Nothing later drops the element from the output.
        Me.fuelQuantityField = New EquationC1C8InputsTypeFuelQuantity
    End Sub
    
    Public Property FuelQuantity() As EquationC1C8InputsTypeFuelQuantity
        Get
            Return Me.fuelQuantityField
        End Get
        Set
            Me.fuelQuantityField = value
        End Set
    End Property
    
    Public Property UseDefaultCh4Ef() As System.Nullable(Of Boolean)
        Get
            Return Me.useDefaultCh4EfField
        End Get
        Set
            Me.useDefaultCh4EfField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UseDefaultCh4EfSpecified() As Boolean
        Get
            ' XmlSerializer reads this flag to decide whether to write UseDefaultCh4Ef, so Nothing
            ' leaves the element out. The setter ignores its input because storing a read value
            ' already makes HasValue true.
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
Partial Public Class EquationC1C8InputsTypeFuelQuantity
    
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
    ''' Written as the element's text, so UOM "t" with Value 12.5 serializes as a FuelQuantity
    ''' element with attribute UOM="t" and text 12.5. As a non-nullable Decimal it is written as 0
    ''' when never set.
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
