' Wraps one natural-gas usage amount for XmlSerializer. The outer class always carries a
' NaturalGasUsage child, created in its constructor. That child writes its ThermsPerYearUOM unit
' as a UOM attribute and its Decimal amount as element text, and it leaves the unit attribute out
' whenever the unit equals ThermsPerYearUOM.blank.
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC1aC8aInputsType
    
    Private naturalGasUsageField As EquationC1aC8aInputsTypeNaturalGasUsage
    
    Public Sub New()
        MyBase.New
        ' Created here so NaturalGasUsage is never Nothing on a new object and callers can set its
        ' Value directly.
        Me.naturalGasUsageField = New EquationC1aC8aInputsTypeNaturalGasUsage
    End Sub
    
    Public Property NaturalGasUsage() As EquationC1aC8aInputsTypeNaturalGasUsage
        Get
            Return Me.naturalGasUsageField
        End Get
        Set
            Me.naturalGasUsageField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC1aC8aInputsTypeNaturalGasUsage
    
    Private uOMField As ThermsPerYearUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As ThermsPerYearUOM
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
            ' Tells XmlSerializer to omit the UOM attribute when the unit is blank. For example, a
            ' blank UOM with Value 250 yields the element with text 250 and no UOM attribute. The
            ' setter does nothing because the flag depends only on the unit.
            Return (Me.uOMField <> ThermsPerYearUOM.blank)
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
