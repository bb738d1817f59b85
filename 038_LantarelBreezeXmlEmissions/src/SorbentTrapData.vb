' An XML-serializable sorbent trap record for one unit or stack/pipe. It holds a monitoring
' system, a begin and end date with separate hours, the Hg system concentration, paired trap
' agreement, indicator, MODC and APS codes, and a list of sampling train records. As in the other
' records, USPIDElementName is computed from USPID and tells the serializer whether to write the
' ID as StackPipeID or UnitID. The constructor creates only the list. Hours are kept apart from
' dates because the date elements carry no time of day.
Imports System.Collections.Generic
Imports System.Xml.Serialization

<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class SorbentTrapData

    Private uspidField As String
    Private monitoringSystemIDField As String
    ''' <summary>
    ''' DataType "date" makes the serializer write only the calendar day, in yyyy-MM-dd form. Any
    ''' time part is dropped, so a 14:00 begin time needs BeginHour to survive.
    ''' </summary>
    Private beginDateField As DateTime
    ''' <summary>
    ''' The serializer's "integer" data type maps to a string, which is why the hour is held as
    ''' text.
    ''' </summary>
    Private beginHourField As String
    Private endDateField As DateTime
    Private endHourField As String
    Private hgSystemConcentrationField As String
    Private pairedTrapAgreementField As String
    Private absoluteDifferenceIndicatorField As IndicatorType
    Private mODCCodeField As MODCCodeType
    Private rATAIndicatorField As IndicatorType
    Private aPSCodeField As SorbentTrapAPSCodeType
    Private samplingTrainDataField As List(Of SamplingTrainData)

    Sub New()
        samplingTrainDataField = New List(Of SamplingTrainData)()
    End Sub

    <XmlElement("StackPipeID", GetType(String))>
    <XmlElement("UnitID", GetType(String))>
    <XmlChoiceIdentifier("USPIDElementName")>
    Public Property USPID As String
        Get
            Return uspidField
        End Get
        Set(value As String)
            uspidField = value
        End Set
    End Property

    ''' <summary>
    ''' An ID that IsStackOrPipeID accepts gives StackPipeID, and anything else gives UnitID. The
    ''' empty setter ignores what deserialization assigns, since the name is always rebuilt from
    ''' USPID.
    ''' </summary>
    <XmlIgnore()>
    Public Property USPIDElementName As USPIDChoiceType
        Get
            If Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID) Then
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)
        End Set
    End Property

    Public Property MonitoringSystemID As String
        Get
            ' Nothing is reported as "", so the element is written empty instead of being left
            ' out.
            If monitoringSystemIDField Is Nothing Then
                Return ""
            Else
                Return monitoringSystemIDField
            End If
        End Get
        Set(value As String)
            monitoringSystemIDField = value
        End Set
    End Property

    <XmlElement(DataType:="date")>
    Public Property BeginDate As DateTime
        Get
            Return beginDateField
        End Get
        Set(value As DateTime)
            beginDateField = value
        End Set
    End Property

    <XmlElement(DataType:="integer")>
    Public Property BeginHour As String
        Get
            ' An unset hour reads as "", so callers never get Nothing.
            If beginHourField Is Nothing Then
                Return ""
            Else
                Return beginHourField
            End If
        End Get
        Set(value As String)
            beginHourField = value
        End Set
    End Property

    <XmlElement(DataType:="date")>
    Public Property EndDate As DateTime
        Get
            Return endDateField
        End Get
        Set(value As DateTime)
            endDateField = value
        End Set
    End Property

    <XmlElement(DataType:="integer")>
    Public Property EndHour As String
        Get
            ' Same rule as BeginHour: Nothing reads as "".
            If endHourField Is Nothing Then
                Return ""
            Else
                Return endHourField
            End If
        End Get
        Set(value As String)
            endHourField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property HgSystemConcentration As String
        Get
            ' Like PairedTrapAgreement below, kept as text and reported as "" when unset, so zero
            ' and "not given" stay distinct.
            If hgSystemConcentrationField Is Nothing Then
                Return ""
            Else
                Return hgSystemConcentrationField
            End If
        End Get
        Set(value As String)
            hgSystemConcentrationField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property PairedTrapAgreement As String
        Get
            If pairedTrapAgreementField Is Nothing Then
                Return ""
            Else
                Return pairedTrapAgreementField
            End If
        End Get
        Set(value As String)
            pairedTrapAgreementField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property AbsoluteDifferenceIndicator As IndicatorType
        Get
            Return absoluteDifferenceIndicatorField
        End Get
        Set(value As IndicatorType)
            absoluteDifferenceIndicatorField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property MODCCode As MODCCodeType
        Get
            Return mODCCodeField
        End Get
        Set(value As MODCCodeType)
            mODCCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property RATAIndicator As IndicatorType
        Get
            Return rATAIndicatorField
        End Get
        Set(value As IndicatorType)
            rATAIndicatorField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property APSCode As SorbentTrapAPSCodeType
        Get
            Return aPSCodeField
        End Get
        Set(value As SorbentTrapAPSCodeType)
            aPSCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Each list item becomes a repeated SamplingTrainData sibling element with no wrapper.
    ''' Replacing the list through the setter with Nothing leaves the element out, while an empty
    ''' list also writes nothing.
    ''' </summary>
    <XmlElement("SamplingTrainData")>
    Public Property SamplingTrainData As List(Of SamplingTrainData)
        Get
            Return samplingTrainDataField
        End Get
        Set(value As List(Of SamplingTrainData))
            samplingTrainDataField = value
        End Set
    End Property

End Class
