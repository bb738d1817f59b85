' Holds the parent-company block of a greenhouse-gas report as objects that XmlSerializer maps to
' and from XML in the report's schema namespace. ParentCompanyDataType owns one wrapper object per
' child element. Each wrapper has a single Value property that is written as the text of its
' element, so these elements carry text and no attributes. The constructor creates all six
' wrappers. Because of that, callers can assign through chains such as City.Value without first
' creating the child, and a new instance serializes with every element present.
Imports Microsoft.VisualBasic
Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataType

    ''' <summary>
    ''' Each field holds one wrapper instance. When a field is Nothing, XmlSerializer leaves that
    ''' element out of the output. Deserialization assigns these fields through the property
    ''' setters, using wrappers built from the matching child elements.
    ''' </summary>
    Private parentCompanyLegalNameField As ParentCompanyDataTypeParentCompanyLegalName

    Private streetAddressField As ParentCompanyDataTypeStreetAddress

    Private cityField As ParentCompanyDataTypeCity

    ''' <summary>
    ''' Unlike its siblings, the state wrapper holds an enumeration rather than a string. The state
    ''' text must therefore match a StateTerritoryList member for XmlSerializer to read it; unknown
    ''' text makes deserialization throw.
    ''' </summary>
    Private stateField As ParentCompanyDataTypeState

    ''' <summary>
    ''' The zip code is kept as a string, so a code that begins with 0 keeps that digit, which a
    ''' numeric type would drop.
    ''' </summary>
    Private zipField As ParentCompanyDataTypeZip

    ''' <summary>
    ''' Percent ownership is held as text, so no numeric format or 0 to 100 range is checked here.
    ''' Whatever string is assigned becomes the element text unchanged.
    ''' </summary>
    Private percentOwnershipInterestField As ParentCompanyDataTypePercentOwnershipInterest

    ''' <summary>
    ''' Pre-creating every wrapper means a fresh object writes all six elements, each empty until
    ''' its Value is set. To leave an element out entirely, a caller must assign Nothing to that
    ''' property.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.parentCompanyLegalNameField = New ParentCompanyDataTypeParentCompanyLegalName()
        Me.streetAddressField = New ParentCompanyDataTypeStreetAddress()
        Me.cityField = New ParentCompanyDataTypeCity()
        Me.stateField = New ParentCompanyDataTypeState()
        Me.zipField = New ParentCompanyDataTypeZip()
        Me.percentOwnershipInterestField = New ParentCompanyDataTypePercentOwnershipInterest()
    End Sub

    '''<remarks/>
    Public Property ParentCompanyLegalName() As ParentCompanyDataTypeParentCompanyLegalName
        Get
            Return Me.parentCompanyLegalNameField
        End Get
        Set(ByVal value As ParentCompanyDataTypeParentCompanyLegalName)
            ' Assigning Nothing here removes the element from serialized output instead of writing
            ' it empty; the same holds for the other five setters.
            Me.parentCompanyLegalNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property StreetAddress() As ParentCompanyDataTypeStreetAddress
        Get
            Return Me.streetAddressField
        End Get
        Set(ByVal value As ParentCompanyDataTypeStreetAddress)
            Me.streetAddressField = value
        End Set
    End Property

    '''<remarks/>
    Public Property City() As ParentCompanyDataTypeCity
        Get
            Return Me.cityField
        End Get
        Set(ByVal value As ParentCompanyDataTypeCity)
            Me.cityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property State() As ParentCompanyDataTypeState
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As ParentCompanyDataTypeState)
            Me.stateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Zip() As ParentCompanyDataTypeZip
        Get
            Return Me.zipField
        End Get
        Set(ByVal value As ParentCompanyDataTypeZip)
            Me.zipField = value
        End Set
    End Property

    '''<remarks/>
    Public Property PercentOwnershipInterest() As ParentCompanyDataTypePercentOwnershipInterest
        Get
            Return Me.percentOwnershipInterestField
        End Get
        Set(ByVal value As ParentCompanyDataTypePercentOwnershipInterest)
            Me.percentOwnershipInterestField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypeParentCompanyLegalName

    ''' <summary>
    ''' XmlTextAttribute on Value makes this string the element's text content, not a nested
    ''' element. A Nothing value leaves the element present but empty as long as the wrapper itself
    ''' exists.
    ''' </summary>
    Private valueField As String

    '''<remarks/>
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypeStreetAddress

    Private valueField As String

    '''<remarks/>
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypeCity

    Private valueField As String

    '''<remarks/>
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypeState

    ''' <summary>
    ''' The enum member is written as its serialized name. There is no Specified companion, so some
    ''' member is always written, even if Value was never assigned.
    ''' </summary>
    Private valueField As StateTerritoryList

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As StateTerritoryList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As StateTerritoryList)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypeZip

    ''' <summary>
    ''' Same text-wrapper shape as the legal name and city wrappers. Because the text is stored as a
    ''' string, no postal-code format is enforced.
    ''' </summary>
    Private valueField As String

    '''<remarks/>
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Class ParentCompanyDataTypePercentOwnershipInterest

    ''' <summary>
    ''' Stored as free text, so a value such as a percent sign or a fraction passes through without
    ''' checks.
    ''' </summary>
    Private valueField As String

    '''<remarks/>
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
