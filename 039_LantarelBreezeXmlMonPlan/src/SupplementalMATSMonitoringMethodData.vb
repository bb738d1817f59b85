' Records one supplemental MATS monitoring method: a parameter code, a method code and the span of
' time it covers. The span is stored as two date and hour pairs, and XmlSerializer writes each
' part as its own element. Only the begin date is a real Date; the begin hour, end date and end
' hour are kept as text. No property validates or converts its value, so ordering and range checks
' on the pair fall to callers.
Option Strict On
Option Explicit On

Imports C = Lantarel.Common.General
Imports Lantarel.Common.Extensions

Imports System.ComponentModel

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class SupplementalMATSMonitoringMethodData

    Private supplementalMATSParameterCodeField As SupplementalMATSParameterCodeType

    Private supplementalMATSMonitoringMethodCodeField As SupplementalMATSMethodCodeType

    ''' <summary>
    ''' A value type, so it is always written; with DataType "date", any time of day is dropped.
    ''' </summary>
    Private beginDateField As Date

    Private beginHourField As String

    Private endDateField As String

    Private endHourField As String

    Public Property SupplementalMATSParameterCode() As SupplementalMATSParameterCodeType
        Get
            Return Me.supplementalMATSParameterCodeField
        End Get
        Set(ByVal value As SupplementalMATSParameterCodeType)
            Me.supplementalMATSParameterCodeField = value
        End Set
    End Property

    Public Property SupplementalMATSMonitoringMethodCode() As SupplementalMATSMethodCodeType
        Get
            Return Me.supplementalMATSMonitoringMethodCodeField
        End Get
        Set(ByVal value As SupplementalMATSMethodCodeType)
            Me.supplementalMATSMonitoringMethodCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property BeginDate() As Date
        Get
            Return Me.beginDateField
        End Get
        Set(ByVal value As Date)
            Me.beginDateField = value
        End Set
    End Property

    ''' <summary>
    ''' The text is written as an xs:integer element, so it should hold whole-number digits only;
    ''' the property itself does no parsing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set(ByVal value As String)
            Me.beginHourField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing omits this element, so an absent end date reads back as Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set(ByVal value As String)
            Me.endDateField = value
        End Set
    End Property

    ''' <summary>
    ''' This works the same way as EndDate: Nothing omits the element rather than writing it as nil.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set(ByVal value As String)
            Me.endHourField = value
        End Set
    End Property

End Class
