Option Strict On
Option Explicit On

''' <summary>
''' A fuel a unit burns over a period, with its use (primary, secondary, ignition ...).
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class UnitFuelData

    Private fuelCodeField As UnitFuelCodeType
    Private indicatorCodeField As IndicatorCodeType
    Private beginDateField As Date
    ''' <summary>
    ''' Unlike BeginDate, the end date is kept as text, so EndDateHour_ must parse it, and any text
    ''' that does not parse counts as having no end date.
    ''' </summary>
    Private endDateField As String

    Public Property FuelCode() As UnitFuelCodeType
        Get
            Return Me.fuelCodeField
        End Get
        Set(ByVal value As UnitFuelCodeType)
            Me.fuelCodeField = value
        End Set
    End Property

    Public Property IndicatorCode() As IndicatorCodeType
        Get
            Return Me.indicatorCodeField
        End Get
        Set(ByVal value As IndicatorCodeType)
            Me.indicatorCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' With DataType "date", XmlSerializer reads and writes only the date part, with no time of
    ''' day.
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
    ''' Because IsNullable is False, an EndDate of Nothing is left out of the XML rather than
    ''' written as an xsi:nil element.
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

    Public Function FuelCode_() As String
        ' Returns the enum member's name, or its number when the value matches no defined member.
        Return Me.FuelCode.ToString()
    End Function

    ''' <summary>
    ''' The end date counts to its last minute (23:59); no end date means no end (MaxValue).
    ''' </summary>
    Public Function EndDateHour_() As Date
        Dim ed As Date
        ' TryParse uses the current culture, and Nothing or an empty string fails it. A text that
        ' parses to midnight of a day returns 23:59 of that day, but a text that already carries a
        ' time gets 23:59 added on top of it.
        If Date.TryParse(Me.EndDate, ed) Then
            Return ed.AddHours(23).AddMinutes(59)
        End If
        Return Date.MaxValue
    End Function

End Class
