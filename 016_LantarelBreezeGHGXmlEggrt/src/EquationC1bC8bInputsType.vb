' Carries one natural-gas usage figure, measured against an MMBtuPerYearUOM unit, for
' XmlSerializer. The outer type always holds a NaturalGasUsage child built in its constructor.
' That child writes its unit as a UOM attribute and its Decimal amount as element text, and it
' drops the attribute while the unit is blank.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC1bC8bInputsType
    
    Private naturalGasUsageField As EquationC1bC8bInputsTypeNaturalGasUsage
    
    Public Sub New()
        MyBase.New
        ' Built eagerly, so the NaturalGasUsage element is always present in the output unless a
        ' caller assigns Nothing.
        Me.naturalGasUsageField = New EquationC1bC8bInputsTypeNaturalGasUsage
    End Sub
    
    Public Property NaturalGasUsage() As EquationC1bC8bInputsTypeNaturalGasUsage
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
Partial Public Class EquationC1bC8bInputsTypeNaturalGasUsage
    
    Private uOMField As MMBtuPerYearUOM
    
    Private valueField As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UOM() As MMBtuPerYearUOM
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
            ' Suppresses the UOM attribute while the unit is MMBtuPerYearUOM.blank. The setter is
            ' ignored because the flag is computed from the unit, and reading a non-blank unit
            ' already makes it true.
            Return (Me.uOMField <> MMBtuPerYearUOM.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            ' Decimal is a value type, so the text is always written, as 0 if never set.
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class
