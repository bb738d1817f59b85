Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' One component (analyzer, flow monitor, DAHS ...) of a unit, stack or pipe. Monitoring systems
''' name their components by ComponentID through MonitoringSystemComponentData.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class ComponentData

    Private componentIDField As String
    Private componentTypeCodeField As ComponentTypeCodeType
    Private sampleAcquisitionMethodCodeField As AcquisitionMethodCodeType
    Private basisCodeField As BasisCodeType
    Private analyzerRangeDataField As List(Of AnalyzerRangeData)
    ' CalibrationStandardData (obsolete since v1.1) is kept so that older plans still read.
    Private calibrationStandardDataField As List(Of CalibrationStandardData)

    ''' <summary>
    ''' Both lists start empty, so a component read from a plan with no AnalyzerRangeData or
    ''' CalibrationStandardData elements still has non-Nothing lists that FindAnalyzerRange_ can
    ''' loop over; the XML serializer adds each element it reads to these lists.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.analyzerRangeDataField = New List(Of AnalyzerRangeData)()
        Me.calibrationStandardDataField = New List(Of CalibrationStandardData)()
    End Sub

    Public Property ComponentID() As String
        Get
            Return Me.componentIDField
        End Get
        Set(ByVal value As String)
            Me.componentIDField = value
        End Set
    End Property

    Public Property ComponentTypeCode() As ComponentTypeCodeType
        Get
            Return Me.componentTypeCodeField
        End Get
        Set(ByVal value As ComponentTypeCodeType)
            Me.componentTypeCodeField = value
        End Set
    End Property

    Public Property SampleAcquisitionMethodCode() As AcquisitionMethodCodeType
        Get
            Return Me.sampleAcquisitionMethodCodeField
        End Get
        Set(ByVal value As AcquisitionMethodCodeType)
            Me.sampleAcquisitionMethodCodeField = value
        End Set
    End Property

    Public Property BasisCode() As BasisCodeType
        Get
            Return Me.basisCodeField
        End Get
        Set(ByVal value As BasisCodeType)
            Me.basisCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Each range is written as a repeated AnalyzerRangeData element directly inside the component,
    ''' with no wrapping list element; CalibrationStandardData below is written the same way.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AnalyzerRangeData")> _
    Public Property AnalyzerRangeData() As List(Of AnalyzerRangeData)
        Get
            Return Me.analyzerRangeDataField
        End Get
        Set(ByVal value As List(Of AnalyzerRangeData))
            Me.analyzerRangeDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("CalibrationStandardData")> _
    Public Property CalibrationStandardData() As List(Of CalibrationStandardData)
        Get
            Return Me.calibrationStandardDataField
        End Get
        Set(ByVal value As List(Of CalibrationStandardData))
            Me.calibrationStandardDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns exactly what ComponentID holds, Nothing included.
    ''' </summary>
    Public Function CID_() As String
        Return Me.ComponentID
    End Function

    ''' <summary>
    ''' Analyzers and flow monitors take a daily calibration error test; other components do not.
    ''' </summary>
    Public Function CanBeCalibratedDaily_() As Boolean
        ' Components of these eleven type codes count as calibratable daily; any other type code
        ' falls to Case Else and returns False.
        Select Case Me.ComponentTypeCode
            Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2, _
                 ComponentTypeCodeType.FLOW, ComponentTypeCodeType.DP, ComponentTypeCodeType.H2O, ComponentTypeCodeType.PM, _
                 ComponentTypeCodeType.HG, ComponentTypeCodeType.HCL, ComponentTypeCodeType.HF
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Like-kind replacement analyzers carry component IDs that begin with "LK".
    ''' </summary>
    Public Function IsLKComponent_() As Boolean
        ' The test ignores case, so an ID like "lk01" also counts, and a component with no ID
        ' returns False instead of throwing.
        Return Me.ComponentID IsNot Nothing AndAlso Me.ComponentID.StartsWith("LK", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The first analyzer range in force at tstamp (both ends included), or Nothing.
    ''' </summary>
    Public Function FindAnalyzerRange_(ByVal tstamp As DateTime) As AnalyzerRangeData
        ' Ranges are checked in list order and the first one that holds tstamp wins, so where two
        ' ranges overlap, the one listed earlier is returned; the AnalyzerRangeData list must not
        ' be Nothing here, which holds unless a caller sets it to Nothing.
        For Each ard As AnalyzerRangeData In Me.AnalyzerRangeData
            If tstamp >= ard.BeginDateHour_() AndAlso tstamp <= ard.EndDateHour_() Then
                Return ard
            End If
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' The range (high, low or dual) an analyzer component works in over a period.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class AnalyzerRangeData

    ''' <summary>
    ''' BeginDate is a typed Date, but the hour and end fields stay strings, so BeginDateHour_ and
    ''' EndDateHour_ parse them on every call and fall back to defaults when parsing fails.
    ''' </summary>
    Private analyzerRangeCodeField As AnalyzerRangeCodeType
    Private dualRangeIndicatorField As IndicatorType
    Private beginDateField As Date
    Private beginHourField As String
    Private endDateField As String
    Private endHourField As String

    Public Property AnalyzerRangeCode() As AnalyzerRangeCodeType
        Get
            Return Me.analyzerRangeCodeField
        End Get
        Set(ByVal value As AnalyzerRangeCodeType)
            Me.analyzerRangeCodeField = value
        End Set
    End Property

    Public Property DualRangeIndicator() As IndicatorType
        Get
            Return Me.dualRangeIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.dualRangeIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' This is serialized as an xs:date value, so only the day part is read or written; the time of
    ''' day comes from BeginHour.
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
    ''' Because IsNullable is False, a Nothing value leaves the element out of the XML instead of
    ''' writing a nil element; EndDateHour_ then treats the range as having no end.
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

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set(ByVal value As String)
            Me.endHourField = value
        End Set
    End Property

    ''' <summary>
    ''' A BeginHour of "7" gives 07:00 on BeginDate; a missing or non-numeric hour leaves hour at 0,
    ''' so the range starts at midnight of BeginDate.
    ''' </summary>
    Public Function BeginDateHour_() As DateTime
        Dim hour As Integer = 0
        Integer.TryParse(Me.BeginHour, hour)
        Return Me.BeginDate.AddHours(hour)
    End Function

    ''' <summary>
    ''' Runs to minute 59 of the end hour; no end date means no end (MaxValue).
    ''' </summary>
    Public Function EndDateHour_() As DateTime
        ' With EndDate parsed to a day and EndHour "23", the end is 23:59 on that day, so a
        ' timestamp at 23:30 still falls in the range. EndDate is parsed by DateTime.TryParse
        ' under the current culture, and when that fails (Nothing included) the result is
        ' DateTime.MaxValue, so every timestamp from the start onward matches. A bad EndHour gives
        ' 00:59 on the end day.
        Dim hour As Integer = 0
        Dim ed As DateTime
        If DateTime.TryParse(Me.EndDate, ed) Then
            Integer.TryParse(Me.EndHour, hour)
            Return ed.AddHours(hour).AddMinutes(59)
        End If
        Return DateTime.MaxValue
    End Function

End Class
