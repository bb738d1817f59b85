' Describes per-fuel tier details for XmlSerializer. A base type carries the tier name and the
' methodology start and end dates. It registers three derived tier types, so a member declared as
' the base type can hold any of them, tagged by xsi:type. The Tier2 type adds monthly high heat
' value readings, an enumerated determination frequency with an optional free-text alternative, an
' emissions details node, and two optional equation-input blocks. Each monthly reading pairs a
' month wrapper with a heat-value element that may carry an is-substituted indicator, which is
' omitted while blank.
Imports System.Xml.Serialization
Imports System.Collections.Generic

<XmlInclude(GetType(Tier1FuelDetailsDataType))>  _
<XmlInclude(GetType(Tier2FuelDetailsDataType))>  _
<XmlInclude(GetType(Tier3FuelDetailsDataType))>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class TierFuelNameDateDetailsDataType
    
    ''' <summary>
    ''' Written as the TierName element only when TierNameSpecified is true.
    ''' </summary>
    Private tierNameField As SPCTierNamesList
    
    ''' <summary>
    ''' Left Nothing by the constructor, so neither date element appears until assigned.
    ''' </summary>
    Private tierMethodologyStartDateField As TierMethodologyStartDate
    
    Private tierMethodologyEndDateField As TierMethodologyEndDate
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TierName() As SPCTierNamesList
        Get
            Return Me.tierNameField
        End Get
        Set
            Me.tierNameField = value
        End Set
    End Property
    
    <XmlIgnoreAttribute()>  _
    Public Property TierNameSpecified() As Boolean
        Get
            ' XmlSerializer writes TierName only while this is true, so a blank tier name leaves
            ' the element out. The setter is ignored because the flag is computed.
            Return (Me.tierNameField <> SPCTierNamesList.blank)
        End Get
        Set
            'ignore
        End Set
    End Property
    
    Public Property TierMethodologyStartDate() As TierMethodologyStartDate
        Get
            Return Me.tierMethodologyStartDateField
        End Get
        Set
            Me.tierMethodologyStartDateField = value
        End Set
    End Property
    
    Public Property TierMethodologyEndDate() As TierMethodologyEndDate
        Get
            Return Me.tierMethodologyEndDateField
        End Get
        Set
            Me.tierMethodologyEndDateField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("Tier2FuelDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Partial Public Class Tier2FuelDetailsDataType
    Inherits TierFuelNameDateDetailsDataType
    
    ''' <summary>
    ''' Created empty by the constructor. The XmlElement attribute on the property writes each entry
    ''' as a repeated Tier2MonthlyHHVDetails element, with no wrapper.
    ''' </summary>
    Private tier2MonthlyHHVDetailsField As List(Of Tier2MonthlyHHVDetailsDataType)
    
    Private frequencyofHighHeatValueDeterminationField As Tier2FuelDetailsDataTypeFrequencyofHighHeatValueDetermination
    
    ''' <summary>
    ''' Free-text alternative to the enumerated frequency. It is not created by default, so it is
    ''' written only when assigned.
    ''' </summary>
    Private otherFrequencyofHighHeatValueDeterminationField As Tier2FuelDetailsDataTypeOtherFrequencyofHighHeatValueDetermination
    
    Private emissionsDetailsNodeField As EmissionsDetailsNodeDataType
    
    ''' <summary>
    ''' Each equation block is written only when it is not Nothing; nothing in this class ties one
    ''' block to the other.
    ''' </summary>
    Private equationC2aC9aInputsField As EquationC2aC9aInputsType
    
    Private equationC2cC9bInputsField As EquationC2cC9bInputsType
    
    Public Sub New()
        MyBase.New
        ' Only the monthly list, the frequency element and the emissions node are created here.
        ' OtherFrequencyofHighHeatValueDetermination and both equation blocks remain Nothing, and
        ' are omitted from output, until a caller sets them.
        Me.tier2MonthlyHHVDetailsField = New List(Of Tier2MonthlyHHVDetailsDataType)
        Me.frequencyofHighHeatValueDeterminationField = New Tier2FuelDetailsDataTypeFrequencyofHighHeatValueDetermination
        Me.emissionsDetailsNodeField = New EmissionsDetailsNodeDataType
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("Tier2MonthlyHHVDetails")>  _
    Public Property Tier2MonthlyHHVDetails() As System.Collections.Generic.List(Of Tier2MonthlyHHVDetailsDataType)
        Get
            Return Me.tier2MonthlyHHVDetailsField
        End Get
        Set
            Me.tier2MonthlyHHVDetailsField = value
        End Set
    End Property
    
    Public Property FrequencyofHighHeatValueDetermination() As Tier2FuelDetailsDataTypeFrequencyofHighHeatValueDetermination
        Get
            Return Me.frequencyofHighHeatValueDeterminationField
        End Get
        Set
            Me.frequencyofHighHeatValueDeterminationField = value
        End Set
    End Property
    
    Public Property OtherFrequencyofHighHeatValueDetermination() As Tier2FuelDetailsDataTypeOtherFrequencyofHighHeatValueDetermination
        Get
            Return Me.otherFrequencyofHighHeatValueDeterminationField
        End Get
        Set
            Me.otherFrequencyofHighHeatValueDeterminationField = value
        End Set
    End Property
    
    Public Property EmissionsDetailsNode() As EmissionsDetailsNodeDataType
        Get
            Return Me.emissionsDetailsNodeField
        End Get
        Set
            Me.emissionsDetailsNodeField = value
        End Set
    End Property
    
    Public Property EquationC2aC9aInputs() As EquationC2aC9aInputsType
        Get
            Return Me.equationC2aC9aInputsField
        End Get
        Set
            Me.equationC2aC9aInputsField = value
        End Set
    End Property
    
    Public Property EquationC2cC9bInputs() As EquationC2cC9bInputsType
        Get
            Return Me.equationC2cC9bInputsField
        End Get
        Set
            Me.equationC2cC9bInputsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("Tier2MonthlyHHVDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Partial Public Class Tier2MonthlyHHVDetailsDataType
    
    ''' <summary>
    ''' The month sits in its own element class whose value is the text, so it is written as a
    ''' MonthName element with the enum as content; Nothing omits it.
    ''' </summary>
    Private monthNameField As Tier2MonthlyHHVDetailsDataTypeMonthName
    
    Private highHeatValueField As Tier2MonthlyHHVDetailsDataTypeHighHeatValue
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property MonthName() As Tier2MonthlyHHVDetailsDataTypeMonthName
        Get
            Return Me.monthNameField
        End Get
        Set
            Me.monthNameField = value
        End Set
    End Property
    
    Public Property HighHeatValue() As Tier2MonthlyHHVDetailsDataTypeHighHeatValue
        Get
            Return Me.highHeatValueField
        End Get
        Set
            Me.highHeatValueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class Tier2MonthlyHHVDetailsDataTypeMonthName
    
    ''' <summary>
    ''' Has no blank check, so the month is always written once the MonthName wrapper exists.
    ''' </summary>
    Private valueField As MonthNameList
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As MonthNameList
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
Partial Public Class Tier2MonthlyHHVDetailsDataTypeHighHeatValue
    Inherits MeasurementDetailsDataType2
    
    ''' <summary>
    ''' The content comes from MeasurementDetailsDataType2, so this element can carry the
    ''' IsSubstitutedIndicator child.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Partial Public Class MeasurementDetailsDataType2
    
    ''' <summary>
    ''' Written as an IsSubstitutedIndicator child element rather than an attribute, since no
    ''' XmlAttribute marks it.
    ''' </summary>
    Private isSubstitutedIndicatorField As IndicatorDataType
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property IsSubstitutedIndicator() As IndicatorDataType
        Get
            Return Me.isSubstitutedIndicatorField
        End Get
        Set
            Me.isSubstitutedIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IsSubstitutedIndicatorSpecified() As Boolean
        Get
            ' A blank indicator leaves the child out, and any other IndicatorDataType value writes
            ' it. The setter is ignored because the flag is derived.
            Return (Me.isSubstitutedIndicatorField <> IndicatorDataType.blank)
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
Partial Public Class Tier2FuelDetailsDataTypeFrequencyofHighHeatValueDetermination
    
    Private valueField As SPCFrequencyList
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The enumerated frequency is the element text. Tier2's constructor creates this wrapper, so
    ''' the element is written unless the wrapper is replaced with Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As SPCFrequencyList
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
Partial Public Class Tier2FuelDetailsDataTypeOtherFrequencyofHighHeatValueDetermination
    
    Private valueField As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Accepts any string as the element text, with no enum restriction.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class
