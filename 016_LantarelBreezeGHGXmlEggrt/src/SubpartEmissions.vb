''' <summary>
''' Small wrapper classes whose single Value becomes the text content of a facility detail element.
''' They cover a cogeneration emissions indicator, the primary and second primary NAICS codes, and
''' one additional NAICS code. Each is marked as an anonymous XML type, so it maps to an element
''' declared inline rather than to a named schema type. Only the indicator wrapper sets its value in
''' a constructor.
''' </summary>
<System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsCogenerationUnitEmissionsIndicator
    Inherits System.Object

    ''' <summary>
    ''' Typed as YesNoNATypeList rather than text, so only that type's values can be written.
    ''' </summary>
    Private valueField As YesNoNATypeList

    Public Sub New()
        MyBase.New()
        ' Assigns a fresh YesNoNATypeList, so Value is set from the start on a new indicator.
        Me.valueField = New YesNoNATypeList
    End Sub

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As YesNoNATypeList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As YesNoNATypeList)
            Me.valueField = value
        End Set
    End Property
End Class


<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class FacilitySiteAllDetailsPrimaryNAICSCode
    Inherits System.Object

    ''' <summary>
    ''' Not set by any constructor, so it holds the type's default until assigned.
    ''' </summary>
    Private valueField As PrimaryNAICSCodeList

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As PrimaryNAICSCodeList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As PrimaryNAICSCodeList)
            Me.valueField = value
        End Set
    End Property
End Class


<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class FacilitySiteAllDetailsSecondPrimaryNAICSCode
    Inherits System.Object

    ''' <summary>
    ''' Uses the same code list as the primary code, so both elements accept the same values.
    ''' </summary>
    Private valueField As PrimaryNAICSCodeList

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As PrimaryNAICSCodeList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As PrimaryNAICSCodeList)
            Me.valueField = value
        End Set
    End Property
End Class


<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class AdditionalNAICSCodesDataTypeAdditionalNAICSCode
    Inherits System.Object

    ''' <summary>
    ''' Plain text, unlike the two primary code wrappers, so any code string is accepted here.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class
