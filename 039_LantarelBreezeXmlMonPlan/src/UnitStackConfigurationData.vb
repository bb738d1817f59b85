' Links a stack or pipe to a unit over a date range read from XML, with the end date kept as text
' so it may be absent. EndDate_ turns that text into a Date, treating missing or unparseable text
' as open-ended. The IsConfigurationActive_ overloads then compare calendar days against the begin
' date and that end date.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType(AnonymousType:=True), _
 XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class UnitStackConfigurationData
#Region "Shared/Static members"
#End Region 'Shared/Static members

#Region "Private data"
    Private stackPipeIDField As String
    Private unitIDField As String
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
    Public Property StackPipeID() As String
        Get
            Return stackPipeIDField
        End Get
        Set(ByVal value As String)
            stackPipeIDField = value
        End Set
    End Property
    Public Property UnitID() As String '#-1 in schema, but keep string
        Get
            Return unitIDField
        End Get
        Set(ByVal value As String)
            unitIDField = value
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
    ''' <summary>
    ''' A failed parse returns midnight of the last representable day. Callers compare only the
    ''' .Date part, so the missing time of day does not shorten the range.
    ''' </summary>
    Public Function EndDate_() As Date
        Dim result As Date
        If Date.TryParse(EndDate, result) Then
            Return result
        Else
            Return Date.MaxValue.Date
        End If
    End Function
    ''' <summary>
    ''' Both bounds are inclusive and compared by calendar day, so any hour on the end date counts
    ''' as active. For example, with begin 2010-01-01 and end "2010-06-30", a timestamp of
    ''' 2010-06-30 18:00 returns True.
    ''' </summary>
    Public Function IsConfigurationActive_(ByVal tstamp As Date) As Boolean
        Return tstamp.Date >= BeginDate AndAlso tstamp.Date <= EndDate_()
    End Function
    ''' <summary>
    ''' When startTstamp is not after endTstamp, this reduces to an overlap test: the period's end
    ''' is on or after BeginDate and its start is on or before the end date. For example, with a
    ''' configuration from 2010-03-01 to "2010-03-31", the period 2010-02-15 to 2010-03-05 is
    ''' active.
    ''' </summary>
    Public Function IsConfigurationActive_(ByVal startTstamp As Date, ByVal endTstamp As Date) As Boolean
        Return ( _
            (startTstamp.Date >= BeginDate OrElse endTstamp.Date >= BeginDate) _
            AndAlso (startTstamp.Date <= EndDate_() OrElse endTstamp.Date <= EndDate_()) _
        )
    End Function
#End Region 'Xml properties
End Class 'UnitStackConfigurationData
