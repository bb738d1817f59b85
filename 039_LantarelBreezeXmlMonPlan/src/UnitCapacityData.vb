' Holds one unit capacity record read from XML: the maximum hourly heat input as raw text, a begin
' date, and an end date kept as text so it may be absent. The helper functions turn that text into
' a usable end-of-period timestamp and a nullable decimal.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports Lantarel.Common.General
Imports System.Globalization

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType(AnonymousType:=True), _
 XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class UnitCapacityData
#Region "Shared/Static members"
#End Region 'Shared/Static members

#Region "Private data"
    Private maximumHourlyHeatInputCapacityField As String
    Private beginDateField As Date
    Private endDateField As String
#End Region 'Private data

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region 'Constructors

#Region "Methods"

#End Region 'Methods

#Region "Properties"

#End Region 'Properties

#Region "Xml properties"
#Disable Warning BC42105
#Disable Warning BC42106
    ''' <summary>
    ''' EndDate holds only a day, so adding 23 hours 59 minutes moves it to the last minute of that
    ''' day, and hourly timestamps on the final day fall inside the range. For example, "2008-12-31"
    ''' becomes 2008-12-31 23:59. A missing or unparseable end date returns Date.MaxValue, which
    ''' means open-ended.
    ''' </summary>
    Public Function EndDateHour_() As Date
        Dim ed As Date
        If Date.TryParse(EndDate, ed) Then
            Return ed.AddHours(23).AddMinutes(59) 'So that "2008-12-31" includes "2008-12-31 23:30".
        Else
            Return Date.MaxValue
        End If
    End Function
    Public Function MaximumHourlyHeatInputCapacity_() As Decimal?
        ' The IsNumeric check means blank or non-numeric text returns Nothing instead of making
        ' Decimal.Parse throw. The parse uses NumberStyles.Any with the invariant culture.
        If IsNumeric(MaximumHourlyHeatInputCapacity) Then
            Return Decimal.Parse(MaximumHourlyHeatInputCapacity, NumberStyles.Any, CultureInfo.InvariantCulture)
        Else
            Return Nothing
        End If
    End Function
    Public Property MaximumHourlyHeatInputCapacity() As String
        Get
            Return maximumHourlyHeatInputCapacityField
        End Get
        Set(ByVal value As String)
            maximumHourlyHeatInputCapacityField = value
        End Set
    End Property
    <XmlElement(DataType:="date")> _
    Public Property BeginDate() As Date
        Get
            Return beginDateField
        End Get
        Set(ByVal value As Date)
            beginDateField = value
        End Set
    End Property
    <XmlElement(IsNullable:=False)> _
    Public Property EndDate() As String
        Get
            Return endDateField
        End Get
        Set(ByVal value As String)
            endDateField = value
        End Set
    End Property
#Enable Warning BC42105
#Enable Warning BC42106
#End Region 'Xml properties
End Class 'UnitCapacityData
