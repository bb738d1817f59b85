' Holds one monitoring-plan comment and the date range it applies to, as an XML-serializable
' record whose properties pass straight through to their fields.
Option Strict On
Option Explicit On

Imports System.ComponentModel

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringPlanCommentData

    Private monitoringPlanCommentField As String

    Private beginDateField As Date

    Private endDateField As String

    Public Property MonitoringPlanComment() As String
        Get
            Return Me.monitoringPlanCommentField
        End Get
        Set(ByVal value As String)
            Me.monitoringPlanCommentField = value
        End Set
    End Property

    ''' <summary>
    ''' Only the day part is written; an unset value appears as 0001-01-01.
    ''' </summary>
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
    ''' Nothing omits the element, so the text may be missing; it is not checked as a date here.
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

End Class
