' Declares the plain data classes that System.Xml.Serialization.XmlSerializer turns into XML
' elements in one schema namespace, and fills back in when it reads such XML. The identifier and
' code-list classes each hold a single text value plus one or two XML attributes that qualify it.
' The composite classes (facility site type, country, county, tribal identity, mailing address,
' individual and organization) hold such values and further types as child elements. No property
' checks or changes what it stores, so the shape of the XML comes entirely from the attributes and
' from member names and order. A caller builds an object graph and hands it to a serializer, or
' gets one back from deserializing a document.
Option Explicit On
Option Strict On


''' <summary>
''' Maps an element whose character content is the identifier and whose OtherPermitIdentifierContext
''' attribute qualifies it. The element is named OtherPermitIdentifier only when this type is the
''' document root; held as a property of another class, it takes that property's name instead.
''' DebuggerStepThrough makes the debugger step over these accessors, and Serializable lets binary
''' formatters copy the private fields by name.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("OtherPermitIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class OtherPermitIdentifierDataType
    
    ''' <summary>
    ''' Holds the attribute text as read or as set by the caller; while it is Nothing the serializer
    ''' leaves the attribute out of the output.
    ''' </summary>
    Private otherPermitIdentifierContextField As String
    
    ''' <summary>
    ''' Backs Value; while it is Nothing the element is written with no text between its tags.
    ''' </summary>
    Private valueField As String
    
    ''' <summary>
    ''' Written as an unqualified attribute named after the property, so renaming the property
    ''' renames the attribute and breaks reading of XML in the existing form.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property OtherPermitIdentifierContext() As String
        Get
            Return Me.otherPermitIdentifierContextField
        End Get
        Set
            Me.otherPermitIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlText places this string as the element's own character content rather than as a child
    ''' element; the serializer allows at most one such member per class.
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

''' <summary>
''' Same shape as OtherPermitIdentifierDataType: the element text is the identifier and the
''' PenaltyIdentifierContext attribute qualifies it. As a document root the element is named
''' PenaltyIdentifier.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("PenaltyIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class PenaltyIdentifierDataType
    
    ''' <summary>
    ''' Nothing here omits the PenaltyIdentifierContext attribute on write; any string, empty
    ''' included, is written as given.
    ''' </summary>
    Private penaltyIdentifierContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property PenaltyIdentifierContext() As String
        Get
            Return Me.penaltyIdentifierContextField
        End Get
        Set
            Me.penaltyIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The penalty identifier itself, carried as the element's character content.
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

''' <summary>
''' Maps a permit identifier element whose text is the identifier and whose PermitIdentifierContext
''' attribute qualifies it; PermitIdentifier is the element name only when this object is serialized
''' as the root.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("PermitIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class PermitIdentifierDataType
    
    ''' <summary>
    ''' Backs the PermitIdentifierContext attribute; an absent attribute in the input leaves this
    ''' field Nothing after reading.
    ''' </summary>
    Private permitIdentifierContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property PermitIdentifierContext() As String
        Get
            Return Me.permitIdentifierContextField
        End Get
        Set
            Me.permitIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Element text for the permit identifier; the setter stores whatever it is given without
    ''' trimming or checking.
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

''' <summary>
''' Maps a permitted-feature identifier: the text content is the identifier, and the
''' PermittedFeatureIdentifierContext attribute qualifies it. Like the other identifier classes, it
''' has no child elements.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("PermittedFeatureIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class PermittedFeatureIdentifierDataType
    
    ''' <summary>
    ''' Nothing here means the context attribute is not written at all, unlike an empty string,
    ''' which is written as an empty attribute value.
    ''' </summary>
    Private permittedFeatureIdentifierContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property PermittedFeatureIdentifierContext() As String
        Get
            Return Me.permittedFeatureIdentifierContextField
        End Get
        Set
            Me.permittedFeatureIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Character content of the element; this class carries no child elements besides it.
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

''' <summary>
''' Maps a code-list reference whose text is the code list's identifier and whose two attributes
''' give the list's version and the version's agency. For example, CodeListVersionIdentifier "1",
''' CodeListVersionAgencyIdentifier "A" and Value "L" serialize as a PermitTypeCodeListIdentifier
''' element carrying both attributes with the text L. The same three-member shape repeats in every
''' CodeListIdentifier class below.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("PermitTypeCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class PermitTypeCodeListIdentifierDataType
    
    ''' <summary>
    ''' Source of the CodeListVersionIdentifier attribute; left Nothing, the attribute is omitted.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    ''' <summary>
    ''' Source of the CodeListVersionAgencyIdentifier attribute; it is independent of the version
    ''' field, so either one can be written without the other.
    ''' </summary>
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The code list's identifier, written as the element's text after the two attributes have been
    ''' placed on its start tag.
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

''' <summary>
''' Code-list reference for reference points, with the same version and agency attributes and text
''' content as PermitTypeCodeListIdentifierDataType; only the root element name and class name
''' differ.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ReferencePointCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ReferencePointCodeListIdentifierDataType
    
    ''' <summary>
    ''' Version attribute value; the setter stores it as given, and no format is checked here.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The code list's identifier, held as the element's character content.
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

''' <summary>
''' Maps a report identifier element: its text is the identifier and its ReportIdentifierContext
''' attribute qualifies it, following the same pattern as the other context-qualified identifier
''' classes.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ReportIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ReportIdentifierDataType
    
    ''' <summary>
    ''' Backs ReportIdentifierContext; Nothing leaves the attribute out of the written element.
    ''' </summary>
    Private reportIdentifierContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ReportIdentifierContext() As String
        Get
            Return Me.reportIdentifierContextField
        End Get
        Set
            Me.reportIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The report identifier text; Nothing writes an element with no content.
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

''' <summary>
''' Code-list reference for report types: version and agency as attributes, the list identifier as
''' text.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ReportTypeCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ReportTypeCodeListIdentifierDataType
    
    ''' <summary>
    ''' Backs the version attribute for the report type code list; Nothing omits it.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Text content naming the report type code list.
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

''' <summary>
''' Code-list reference for result qualifiers, built like the other CodeListIdentifier classes, with
''' two optional attributes and a text value.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ResultQualifierCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ResultQualifierCodeListIdentifierDataType
    
    ''' <summary>
    ''' Version attribute for the result qualifier code list; it is written only when this field is
    ''' not Nothing.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The result qualifier code list's identifier, serialized as element text.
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

''' <summary>
''' Code-list reference for states: version and agency attributes plus the list identifier as text.
''' As a document root the element is named StateCodeListIdentifier.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("StateCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class StateCodeListIdentifierDataType
    
    ''' <summary>
    ''' Backs CodeListVersionIdentifier; no link to the agency field is enforced, so each can be set
    ''' alone.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' State code list identifier, written as the element's character content.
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

''' <summary>
''' Maps a substance identifier whose text is the identifier and whose SubstanceIdentifierContext
''' attribute qualifies it.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("SubstanceIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class SubstanceIdentifierDataType
    
    ''' <summary>
    ''' Context attribute for the substance identifier; Nothing keeps the attribute off the element.
    ''' </summary>
    Private substanceIdentifierContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property SubstanceIdentifierContext() As String
        Get
            Return Me.substanceIdentifierContextField
        End Get
        Set
            Me.substanceIdentifierContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The substance identifier string, written as element text.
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

''' <summary>
''' Maps a substance name: the element text is the name and the SubstanceNameContext attribute
''' qualifies it. Its shape matches SubstanceIdentifierDataType, with only the element and attribute
''' names differing.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("SubstanceName", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class SubstanceNameDataType
    
    ''' <summary>
    ''' Backs SubstanceNameContext; omitted from the output while Nothing.
    ''' </summary>
    Private substanceNameContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property SubstanceNameContext() As String
        Get
            Return Me.substanceNameContextField
        End Get
        Set
            Me.substanceNameContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The substance name as character content; any characters that are special in XML are escaped
    ''' by the writer on output.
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

''' <summary>
''' Code-list reference for tribal codes, with version and agency attributes and text content.
''' TribalIdentityCodeDataType below holds this type in its TribalCodeListIdentifier property.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("TribalCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class TribalCodeListIdentifierDataType
    
    ''' <summary>
    ''' Version attribute for the tribal code list; it is written only when set.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Tribal code list identifier held as the element's text.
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

''' <summary>
''' Maps a violation identifier with its text as the identifier and a ViolationIdentiferContext
''' attribute. The element, attribute and class names are used exactly as spelled here, and XML
''' using any other spelling is not matched on read.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ViolationIdentifer", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ViolationIdentiferDataType
    
    ''' <summary>
    ''' Backs ViolationIdentiferContext; Nothing leaves the attribute off the element.
    ''' </summary>
    Private violationIdentiferContextField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ViolationIdentiferContext() As String
        Get
            Return Me.violationIdentiferContextField
        End Get
        Set
            Me.violationIdentiferContextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The violation identifier text, written as the element's content.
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

''' <summary>
''' Code-list reference for violation types: two optional attributes and the list identifier as
''' text, following the same pattern as the other code-list classes.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ViolationTypeCodeListIdentifier", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class ViolationTypeCodeListIdentifierDataType
    
    ''' <summary>
    ''' Version attribute for the violation type code list; omitted while Nothing.
    ''' </summary>
    Private codeListVersionIdentifierField As String
    
    Private codeListVersionAgencyIdentifierField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionIdentifier() As String
        Get
            Return Me.codeListVersionIdentifierField
        End Get
        Set
            Me.codeListVersionIdentifierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodeListVersionAgencyIdentifier() As String
        Get
            Return Me.codeListVersionAgencyIdentifierField
        End Get
        Set
            Me.codeListVersionAgencyIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Violation type code list identifier, held as character content.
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

''' <summary>
''' Maps a facility site type as three child elements rather than attributes, because none of its
''' properties carries an XML attribute marker. The root element name FacilitySiteType differs from
''' the class name, but it is used only when this object is the document root.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("FacilitySiteType", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)>  _
Public Class FacilitySiteDataType
    
    ''' <summary>
    ''' Backs the FacilitySiteTypeCode child element; a Nothing value causes the serializer to skip
    ''' the element entirely.
    ''' </summary>
    Private facilitySiteTypeCodeField As String
    
    ''' <summary>
    ''' Holds a nested object that is written as a FacilitySiteTypeCodeListIdentifier child element;
    ''' while Nothing, no element is written.
    ''' </summary>
    Private facilitySiteTypeCodeListIdentifierField As FacilitySiteTypeCodeListIdentifierDataType
    
    Private facilitySiteTypeNameField As String
    
    ''' <summary>
    ''' Children are written in declaration order (code, code-list identifier, name), so moving a
    ''' property changes the element order in the output.
    ''' </summary>
    Public Property FacilitySiteTypeCode() As String
        Get
            Return Me.facilitySiteTypeCodeField
        End Get
        Set
            Me.facilitySiteTypeCodeField = value
        End Set
    End Property
    
    Public Property FacilitySiteTypeCodeListIdentifier() As FacilitySiteTypeCodeListIdentifierDataType
        Get
            Return Me.facilitySiteTypeCodeListIdentifierField
        End Get
        Set
            Me.facilitySiteTypeCodeListIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Last child element, written after the code-list identifier; Nothing omits it.
    ''' </summary>
    Public Property FacilitySiteTypeName() As String
        Get
            Return Me.facilitySiteTypeNameField
        End Get
        Set
            Me.facilitySiteTypeNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Maps a country identity as up to three child elements in the type's namespace: code, code-list
''' reference and name. MailingAddressDataType holds it in its CountryIdentity property, so the
''' element name there matches the root name given here.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("CountryIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)>  _
Public Class CountryIdentityDataType
    
    ''' <summary>
    ''' Text of the CountryCode child element; no lookup against the code list is made here.
    ''' </summary>
    Private countryCodeField As String
    
    Private countryCodeListIdentifierField As CountryCodeListIdentifierDataType
    
    Private countryNameField As String
    
    ''' <summary>
    ''' Each unannotated property becomes a child element named after the property, so renaming it
    ''' changes the XML the class reads and writes.
    ''' </summary>
    Public Property CountryCode() As String
        Get
            Return Me.countryCodeField
        End Get
        Set
            Me.countryCodeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nested code-list reference that identifies which list CountryCode comes from; the two values
    ''' are stored separately and never checked against each other.
    ''' </summary>
    Public Property CountryCodeListIdentifier() As CountryCodeListIdentifierDataType
        Get
            Return Me.countryCodeListIdentifierField
        End Get
        Set
            Me.countryCodeListIdentifierField = value
        End Set
    End Property
    
    Public Property CountryName() As String
        Get
            Return Me.countryNameField
        End Get
        Set
            Me.countryNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Maps a county identity with the same code, code-list and name layout as CountryIdentityDataType.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("CountyIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class CountyIdentityDataType
    
    ''' <summary>
    ''' County code text; Nothing omits the CountyCode element.
    ''' </summary>
    Private countyCodeField As String
    
    Private countyCodeListIdentifierField As CountyCodeListIdentifierDataType
    
    Private countyNameField As String
    
    Public Property CountyCode() As String
        Get
            Return Me.countyCodeField
        End Get
        Set
            Me.countyCodeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nested object written as a CountyCodeListIdentifier child element when not Nothing.
    ''' </summary>
    Public Property CountyCodeListIdentifier() As CountyCodeListIdentifierDataType
        Get
            Return Me.countyCodeListIdentifierField
        End Get
        Set
            Me.countyCodeListIdentifierField = value
        End Set
    End Property
    
    Public Property CountyName() As String
        Get
            Return Me.countyNameField
        End Get
        Set
            Me.countyNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Maps a tribal identity as code, code-list reference and name children. As the root, the element
''' is named TribalIdentity rather than after the class.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("TribalIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)>  _
Public Class TribalIdentityCodeDataType
    
    ''' <summary>
    ''' Text of the TribalCode child element.
    ''' </summary>
    Private tribalCodeField As String
    
    ''' <summary>
    ''' Holds a TribalCodeListIdentifierDataType from this file, so the reference is written with
    ''' its version and agency attributes and its text inside a TribalCodeListIdentifier element.
    ''' </summary>
    Private tribalCodeListIdentifierField As TribalCodeListIdentifierDataType
    
    Private tribalNameField As String
    
    Public Property TribalCode() As String
        Get
            Return Me.tribalCodeField
        End Get
        Set
            Me.tribalCodeField = value
        End Set
    End Property
    
    Public Property TribalCodeListIdentifier() As TribalCodeListIdentifierDataType
        Get
            Return Me.tribalCodeListIdentifierField
        End Get
        Set
            Me.tribalCodeListIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Tribal name, written last among the three children; Nothing omits it.
    ''' </summary>
    Public Property TribalName() As String
        Get
            Return Me.tribalNameField
        End Get
        Set
            Me.tribalNameField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Maps a mailing address as up to six child elements written in declaration order: street text,
''' supplemental text, city, state identity, postal code and country identity. Any member left
''' Nothing is skipped rather than written empty.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("MailingAddress", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class MailingAddressDataType
    
    ''' <summary>
    ''' First address line, written as the MailingAddressText element.
    ''' </summary>
    Private mailingAddressTextField As String
    
    Private supplementalAddressTextField As String
    
    Private mailingAddressCityNameField As String
    
    ''' <summary>
    ''' Nested state identity object, written as a StateIdentity element between the city and the
    ''' postal code.
    ''' </summary>
    Private stateIdentityField As StateIdentityDataType
    
    ''' <summary>
    ''' Postal code held as its own object type rather than a string, so it is written as an
    ''' AddressPostalCode element with whatever content that type defines.
    ''' </summary>
    Private addressPostalCodeField As AddressPostalCodeDataType
    
    Private countryIdentityField As CountryIdentityDataType
    
    Public Property MailingAddressText() As String
        Get
            Return Me.mailingAddressTextField
        End Get
        Set
            Me.mailingAddressTextField = value
        End Set
    End Property
    
    Public Property SupplementalAddressText() As String
        Get
            Return Me.supplementalAddressTextField
        End Get
        Set
            Me.supplementalAddressTextField = value
        End Set
    End Property
    
    Public Property MailingAddressCityName() As String
        Get
            Return Me.mailingAddressCityNameField
        End Get
        Set
            Me.mailingAddressCityNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting this to Nothing removes the StateIdentity element from the output; nothing is
    ''' defaulted in its place.
    ''' </summary>
    Public Property StateIdentity() As StateIdentityDataType
        Get
            Return Me.stateIdentityField
        End Get
        Set
            Me.stateIdentityField = value
        End Set
    End Property
    
    Public Property AddressPostalCode() As AddressPostalCodeDataType
        Get
            Return Me.addressPostalCodeField
        End Get
        Set
            Me.addressPostalCodeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Last child of the address; it uses CountryIdentityDataType from this file, so its code,
    ''' code-list and name appear nested inside a CountryIdentity element.
    ''' </summary>
    Public Property CountryIdentity() As CountryIdentityDataType
        Get
            Return Me.countryIdentityField
        End Get
        Set
            Me.countryIdentityField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Maps a person's identity: an identifier, title, prefix, then a run of name parts whose element
''' names are chosen one by one, then a suffix. The name parts are two lists kept in step, Items for
''' the text and ItemsElementName for which element each text becomes.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("IndividualIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class IndividualIdentityDataType
    
    ''' <summary>
    ''' Nested identifier object, written first as an IndividualIdentifier element when set.
    ''' </summary>
    Private individualIdentifierField As IndividualIdentifierDataType
    
    Private individualTitleTextField As String
    
    Private namePrefixTextField As String
    
    ''' <summary>
    ''' Texts of the name-part elements, one per element, in output order; the entry at each index
    ''' goes with the ItemsElementName entry at the same index.
    ''' </summary>
    Private itemsField As System.Collections.Generic.List(Of String)
    
    ''' <summary>
    ''' Element-name selectors paired by index with itemsField; it must hold one entry per item, in
    ''' the same order, or serialization cannot name the elements.
    ''' </summary>
    Private itemsElementNameField As System.Collections.Generic.List(Of ItemsChoiceType)
    
    Private nameSuffixTextField As String
    
    ''' <summary>
    ''' Creates both lists empty up front so a caller can add name parts straight away without
    ''' allocating them first.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' With no items, no name-part elements are written between NamePrefixText and
        ' NameSuffixText.
        Me.itemsField = New System.Collections.Generic.List(Of String)
        ' Starts empty to match the empty items list, keeping the two lists the same length.
        Me.itemsElementNameField = New System.Collections.Generic.List(Of ItemsChoiceType)
    End Sub
    
    Public Property IndividualIdentifier() As IndividualIdentifierDataType
        Get
            Return Me.individualIdentifierField
        End Get
        Set
            Me.individualIdentifierField = value
        End Set
    End Property
    
    Public Property IndividualTitleText() As String
        Get
            Return Me.individualTitleTextField
        End Get
        Set
            Me.individualTitleTextField = value
        End Set
    End Property
    
    Public Property NamePrefixText() As String
        Get
            Return Me.namePrefixTextField
        End Get
        Set
            Me.namePrefixTextField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each string may be written as FirstName, LastName, IndividualFullName or MiddleName;
    ''' XmlChoiceIdentifier tells the serializer to read the matching ItemsElementName entry to pick
    ''' one, and the enum's members must match these names. For example, Items {"X","Y"} with
    ''' ItemsElementName {FirstName, LastName} writes a FirstName element holding X, then a LastName
    ''' element holding Y. On read, each element found fills one entry in each list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("FirstName", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("LastName", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("IndividualFullName", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("MiddleName", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName")>  _
    Public Property Items() As System.Collections.Generic.List(Of String)
        Get
            ' Returns the live list, so callers add and remove parts directly; they must change
            ' ItemsElementName at the same index to keep the pairing.
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps these selectors out of the XML as elements of their own; the serializer uses
    ''' them only through the choice identifier on Items.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"),  _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemsElementName() As System.Collections.Generic.List(Of ItemsChoiceType)
        Get
            Return Me.itemsElementNameField
        End Get
        Set
            ' Replacing this list without replacing Items to match leaves the two lists out of
            ' step.
            Me.itemsElementNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Suffix element written after all the name parts; Nothing omits it.
    ''' </summary>
    Public Property NameSuffixText() As String
        Get
            Return Me.nameSuffixTextField
        End Get
        Set
            Me.nameSuffixTextField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Maps an organization as an identifier element followed by its formal name element, both in the
''' type's namespace.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("OrganizationIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Class OrganizationIdentityDataType
    
    ''' <summary>
    ''' Nested identifier object written as an OrganizationIdentifier element; Nothing omits it.
    ''' </summary>
    Private organizationIdentifierField As OrganizationIdentifierDataType
    
    ''' <summary>
    ''' Text of the OrganizationFormalName element, stored as given.
    ''' </summary>
    Private organizationFormalNameField As String
    
    ''' <summary>
    ''' Declared first, so the identifier element is written before the formal name.
    ''' </summary>
    Public Property OrganizationIdentifier() As OrganizationIdentifierDataType
        Get
            Return Me.organizationIdentifierField
        End Get
        Set
            Me.organizationIdentifierField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Second child element; the setter accepts any string, including Nothing, which drops the
    ''' element from the output.
    ''' </summary>
    Public Property OrganizationFormalName() As String
        Get
            Return Me.organizationFormalNameField
        End Get
        Set
            Me.organizationFormalNameField = value
        End Set
    End Property
    
End Class
