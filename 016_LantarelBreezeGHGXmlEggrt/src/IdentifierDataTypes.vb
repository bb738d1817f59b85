''' <summary>
''' Five XML-serializable identifier types of the GHG schema, each holding a string code as element
''' text plus string attributes that qualify it. The three code-list types carry a list version and
''' a version agency; the individual and organization types carry one context attribute instead.
''' They share no base class and no state: XmlSerializer fills the backing fields through the
''' properties on read and reads them back on write. Nothing here checks that a value belongs to any
''' code list or context.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteTypeCodeListIdentifierDataType

    ''' <summary>
    ''' Written as the CodeListVersionIdentifier attribute; when it holds Nothing, XmlSerializer
    ''' writes no attribute.
    ''' </summary>
    Private codeListVersionIdentifierField As String

    Private codeListVersionAgencyIdentifierField As String

    ''' <summary>
    ''' Holds the code itself, written as the element's text and stored exactly as set.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' Without a name argument, the attribute takes the property's name, so renaming the property
    ''' changes the XML it writes and reads.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlText makes the code the element's content rather than a child element.
    ''' </summary>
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

''' <summary>
''' The same members as the facility site type class; XmlType gives each of these classes its own
''' schema type name, so they stay separate classes.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CountryCodeListIdentifierDataType

    ''' <summary>
    ''' Like the other code-list attributes, Nothing here means no attribute in the output.
    ''' </summary>
    Private codeListVersionIdentifierField As String

    Private codeListVersionAgencyIdentifierField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' The country code is the element's text and is not checked against the code list named by the
    ''' attributes.
    ''' </summary>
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

''' <summary>
''' The third code-list type, with the same attributes and text handling as the two above.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CountyCodeListIdentifierDataType

    Private codeListVersionIdentifierField As String

    Private codeListVersionAgencyIdentifierField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set(ByVal value As String)
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' The county code is written as element text and stored as given.
    ''' </summary>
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

''' <summary>
''' Uses one context attribute in place of the code-list version pair.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class IndividualIdentifierDataType

    ''' <summary>
    ''' Written as the IndividualIdentifierContext attribute next to the identifier text;
    ''' XmlSerializer leaves it out when it holds Nothing.
    ''' </summary>
    Private individualIdentifierContextField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property IndividualIdentifierContext() As String
        Get
            Return Me.individualIdentifierContextField
        End Get
        Set(ByVal value As String)
            Me.individualIdentifierContextField = value
        End Set
    End Property

    ''' <summary>
    ''' The identifier string itself becomes the element's text content.
    ''' </summary>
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

''' <summary>
''' The same shape as the individual identifier type, with its own context attribute name.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class OrganizationIdentifierDataType

    Private organizationIdentifierContextField As String

    Private valueField As String

    ''' <summary>
    ''' The attribute name OrganizationIdentifierContext comes from the property name.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property OrganizationIdentifierContext() As String
        Get
            Return Me.organizationIdentifierContextField
        End Get
        Set(ByVal value As String)
            Me.organizationIdentifierContextField = value
        End Set
    End Property

    ''' <summary>
    ''' The organization identifier is written as the element's text and stored exactly as set.
    ''' </summary>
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
