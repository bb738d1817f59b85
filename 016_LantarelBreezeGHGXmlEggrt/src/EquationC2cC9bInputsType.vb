' Describes steam-based inputs for XmlSerializer: a list of monthly steam masses, an optional
' boiler heat value and an optional default-CH4 flag. Each monthly entry pairs a MonthNameList
' month with a Values group holding that month's mass of steam. The constructor creates only the
' monthly list. BoilerHeat and each month's Values stay Nothing, and are omitted, until assigned.
Imports System.Xml.Serialization
Imports System.Collections.Generic

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class EquationC2cC9bInputsType
    
    ''' <summary>
    ''' Backing list for EquationC2cInputs, created empty in the constructor so entries can be added
    ''' at once.
    ''' </summary>
    Private equationC2cInputsField As List(Of EquationC2cInputsTypeEquationC2cMonthlyInputs)
    
    Private boilerHeatField As EquationC2cC9bInputsTypeBoilerHeat
    
    Private useDefaultCh4EfField As System.Nullable(Of Boolean)
    
    Public Sub New()
        MyBase.New
        Me.equationC2cInputsField = New List(Of EquationC2cInputsTypeEquationC2cMonthlyInputs)
    End Sub
    
    ''' <summary>
    ''' XmlArrayItem makes the list a single EquationC2cInputs wrapper element with one
    ''' EquationC2cMonthlyInputs child per entry, so twelve entries give one wrapper with twelve
    ''' children. IsNullable false means null entries get no xsi:nil markup.
    ''' </summary>
    <XmlArrayItemAttribute("EquationC2cMonthlyInputs", IsNullable:=false)>  _
    Public Property EquationC2cInputs() As List(Of EquationC2cInputsTypeEquationC2cMonthlyInputs)
        Get
            Return Me.equationC2cInputsField
        End Get
        Set
            Me.equationC2cInputsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Has no default instance, so BoilerHeat is written only after a caller assigns one.
    ''' </summary>
    Public Property BoilerHeat() As EquationC2cC9bInputsTypeBoilerHeat
        Get
            Return Me.boilerHeatField
        End Get
        Set
            Me.boilerHeatField = value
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
    
    <XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property UseDefaultCh4EfSpecified() As Boolean
        Get
            ' Tells XmlSerializer to write UseDefaultCh4Ef only when it holds True or False. The
            ' setter is ignored because the answer comes from the value itself.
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
Partial Public Class EquationC2cInputsTypeEquationC2cMonthlyInputs
    
    Private monthField As MonthNameList
    
    Private valuesField As EquationC2cInputsTypeEquationC2cMonthlyInputsValues
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The month is always written for each entry, since an enum has no Nothing state and there is
    ''' no Specified companion.
    ''' </summary>
    Public Property Month() As MonthNameList
        Get
            Return Me.monthField
        End Get
        Set
            Me.monthField = value
        End Set
    End Property
    
    Public Property Values() As EquationC2cInputsTypeEquationC2cMonthlyInputsValues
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
Partial Public Class EquationC2cInputsTypeEquationC2cMonthlyInputsValues
    
    ''' <summary>
    ''' The only measurement per month. It stays Nothing unless assigned, in which case the Values
    ''' element is written empty.
    ''' </summary>
    Private massOfSteamField As EquationC2cInputsTypeEquationC2cMonthlyInputsValuesMassOfSteam
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property MassOfSteam() As EquationC2cInputsTypeEquationC2cMonthlyInputsValuesMassOfSteam
        Get
            Return Me.massOfSteamField
        End Get
        Set
            Me.massOfSteamField = value
        End Set
    End Property
End Class
