' Holds one set of monitoring-location attributes as a plain XML-serializable record. Each
' property reads or writes its backing field with no checks or conversion, and XmlSerializer maps
' each property to a child element of the same name. StackPipeData keeps a list of these records
' and writes them as repeated MonitoringLocationAttribData elements. Elevation, stack height and
' both cross areas are kept as text, so callers do any numeric parsing. The schema type is
' anonymous, and the root element has no namespace.
Option Strict On
Option Explicit On

Imports System.ComponentModel

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringLocationAttribData

    ''' <summary>
    ''' The enum-typed fields are value types, so their elements are always written; a field never
    ''' set serializes as the enum's zero value.
    ''' </summary>
    Private ductIndicatorField As IndicatorType

    Private bypassIndicatorField As IndicatorType

    Private groundElevationField As String

    Private stackHeightField As String

    Private materialCodeField As MaterialCodeType

    Private shapeCodeField As ShapeCodeType

    Private crossAreaFlowField As String

    Private crossAreaStackExitField As String

    ''' <summary>
    ''' A Date cannot be Nothing, so this element is always emitted; if unset it is written as
    ''' 0001-01-01.
    ''' </summary>
    Private beginDateField As Date

    ''' <summary>
    ''' This is held as text rather than Date so it can be absent: Nothing leaves the element out
    ''' entirely.
    ''' </summary>
    Private endDateField As String

    Public Property DuctIndicator() As IndicatorType
        Get
            Return Me.ductIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.ductIndicatorField = value
        End Set
    End Property

    Public Property BypassIndicator() As IndicatorType
        Get
            Return Me.bypassIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.bypassIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' With IsNullable:=False, a Nothing value omits the element instead of writing xsi:nil, and a
    ''' missing element reads back as Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property GroundElevation() As String
        Get
            Return Me.groundElevationField
        End Get
        Set(ByVal value As String)
            Me.groundElevationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property StackHeight() As String
        Get
            Return Me.stackHeightField
        End Get
        Set(ByVal value As String)
            Me.stackHeightField = value
        End Set
    End Property

    Public Property MaterialCode() As MaterialCodeType
        Get
            Return Me.materialCodeField
        End Get
        Set(ByVal value As MaterialCodeType)
            Me.materialCodeField = value
        End Set
    End Property

    Public Property ShapeCode() As ShapeCodeType
        Get
            Return Me.shapeCodeField
        End Get
        Set(ByVal value As ShapeCodeType)
            Me.shapeCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CrossAreaFlow() As String
        Get
            Return Me.crossAreaFlowField
        End Get
        Set(ByVal value As String)
            Me.crossAreaFlowField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CrossAreaStackExit() As String
        Get
            Return Me.crossAreaStackExitField
        End Get
        Set(ByVal value As String)
            Me.crossAreaStackExitField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType "date" writes only the calendar day, for example 2015-03-01, so any time of day is
    ''' dropped and reads back as midnight.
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
