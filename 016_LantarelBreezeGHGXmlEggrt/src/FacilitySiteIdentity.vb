' Holds facility identity and address data that is read and written as XML in a fixed namespace,
' with one small class for each XML element. A location address owns a state identity object and a
' postal code object. Both are created with the address, so their child elements exist and can be
' filled in place. The postal code splits into an attribute for its context and element text for
' the code itself. Optional address text is left out of the XML when empty, through a computed
' Specified flag that the serializer checks.
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' Identity information for a Facility or initial facilitySite.  No details, just the valid unique ID and the facilitySiteName in the
''' EPA FRS or GHGRP databases.
''' PLEASE NOTE: This schema is externally defined.  Do not modify this data type to bring it to up Abstract standards unless
'''           the corresponding program is also modified to match.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("FacilitySiteIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)> _
Public Class FacilitySiteIdentityDataType
    Inherits Object

    ''' <summary>
    ''' Held as plain text with no format check. When it is Nothing, the serializer writes no
    ''' element for it.
    ''' </summary>
    Private facilitySiteIdentifierField As String

    Private facilitySiteNameField As String

    Public Property FacilitySiteIdentifier() As String
        Get
            Return Me.facilitySiteIdentifierField
        End Get
        Set(ByVal Value As String)
            Me.facilitySiteIdentifierField = Value
        End Set
    End Property

    Public Property FacilitySiteName() As String
        Get
            Return Me.facilitySiteNameField
        End Get
        Set(ByVal Value As String)
            Me.facilitySiteNameField = Value
        End Set
    End Property
End Class


<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Xml.Serialization.XmlRootAttribute("LocationAddress", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False),  _
System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class LocationAddressDataType


    ''' <summary>
    ''' Parameterless constructor that the serializer uses to create the address when reading XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Private locationAddressTextField As String

    Private supplementalLocationTextField As String

    Private localityNameField As String

    ''' <summary>
    ''' Created with the address, so StateIdentity.StateCode can be set right away without a null
    ''' check. Assigning Nothing through the property leaves the element out of the XML.
    ''' </summary>
    Private stateIdentityField As New StateIdentityDataType

    ''' <summary>
    ''' Created up front for the same reason as the state identity, so the postal code's context and
    ''' value can be filled on a new address.
    ''' </summary>
    Private addressPostalCodeField As New AddressPostalCodeDataType

    Private locationDescriptionTextField As String

    Public Property LocationAddressText() As String
        Get
            Return Me.locationAddressTextField
        End Get
        Set(ByVal Value As String)
            Me.locationAddressTextField = Value
        End Set
    End Property

    Public Property SupplementalLocationText() As String
        Get
            Return Me.supplementalLocationTextField
        End Get
        Set(ByVal Value As String)
            Me.supplementalLocationTextField = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed, not stored. The serializer writes SupplementalLocationText only when this is True,
    ''' so both Nothing and an empty string drop the element. For example, "" gives False and no
    ''' empty tag is written. The setter ignores its value, so reading XML cannot change the result.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SupplementalLocationTextSpecified() As Boolean
        Get
            Return Not String.IsNullOrEmpty(supplementalLocationTextField)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property LocalityName() As String
        Get
            Return Me.localityNameField
        End Get
        Set(ByVal Value As String)
            Me.localityNameField = Value
        End Set
    End Property

    Public Property StateIdentity() As StateIdentityDataType
        Get
            Return Me.stateIdentityField
        End Get
        Set(ByVal Value As StateIdentityDataType)
            Me.stateIdentityField = Value
        End Set
    End Property

    Public Property AddressPostalCode() As AddressPostalCodeDataType
        Get
            Return Me.addressPostalCodeField
        End Get
        Set(ByVal Value As AddressPostalCodeDataType)
            Me.addressPostalCodeField = Value
        End Set
    End Property

    Public Property LocationDescriptionText() As String
        Get
            Return Me.locationDescriptionTextField
        End Get
        Set(ByVal Value As String)
            Me.locationDescriptionTextField = Value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Xml.Serialization.XmlRootAttribute("StateIdentity", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class StateIdentityDataType
    Inherits System.Object

    ''' <summary>
    ''' State code held as free text; nothing here limits it to two letters or to a known list.
    ''' </summary>
    Private stateCodeField As String

    Public Property StateCode() As String
        Get
            Return Me.stateCodeField
        End Get
        Set(ByVal Value As String)
            Me.stateCodeField = Value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
System.Xml.Serialization.XmlRootAttribute("AddressPostalCode", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False),  _
System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class AddressPostalCodeDataType


    ''' <summary>
    ''' Written as an attribute on the AddressPostalCode element rather than as a child element.
    ''' </summary>
    Private addressPostalCodeContextField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property AddressPostalCodeContext() As String
        Get
            Return Me.addressPostalCodeContextField
        End Get
        Set(ByVal Value As String)
            Me.addressPostalCodeContextField = Value
        End Set
    End Property

    ''' <summary>
    ''' Becomes the element's text content. A code of 12345 with context X is written as element
    ''' text 12345 carrying that context as an attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal Value As String)
            Me.valueField = Value
        End Set
    End Property
End Class
