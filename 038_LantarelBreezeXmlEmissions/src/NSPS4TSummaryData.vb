' An XML-serializable summary record for one unit or stack/pipe. It holds a CO2 emission standard
' code, MODUSValue with its unit code, an electrical load code, an indicator and comment for when
' no compliance period has ended, a list of compliance period records and an optional
' fourth-quarter record. The ID uses the same XmlChoiceIdentifier pairing as the other records:
' USPIDElementName decides whether USPID is written as StackPipeID or UnitID. The constructor sets
' up only the list.
Imports System.Collections.Generic
Imports System.Xml.Serialization

<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class NSPS4TSummaryData

    Private uspidField As String
    Private cO2EmissionStandardCodeField As NSPS4TEmissionStandardCodeType
    Private mODUSValueField As String
    Private mODUSUOMCodeField As NSPS4TMODUSUOMCodeType
    Private electricalLoadCodeField As NSPS4TElectricalLoadCodeType
    Private noCompliancePeriodEndedIndicatorField As IndicatorType
    Private noCompliancePeriodEndedCommentField As String
    Private nSPS4TCompliancePeriodDataField As List(Of NSPS4TCompliancePeriodData)
    Private nSPS4TFourthQuarterDataField As NSPS4TFourthQuarterData

    ''' <summary>
    ''' The list exists from the start so items can be added directly. The fourth-quarter record is
    ''' left as Nothing, and the serializer omits a null element, so that part appears in the XML
    ''' only once it is assigned.
    ''' </summary>
    Sub New()
        nSPS4TCompliancePeriodDataField = New List(Of NSPS4TCompliancePeriodData)()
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
    ''' Computed from USPID on every read: an ID that IsStackOrPipeID accepts is written as
    ''' StackPipeID, and any other as UnitID. The empty setter discards the value the deserializer
    ''' supplies.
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

    <XmlElement(IsNullable:=False)>
    Public Property CO2EmissionStandardCode As NSPS4TEmissionStandardCodeType
        Get
            Return cO2EmissionStandardCodeField
        End Get
        Set(value As NSPS4TEmissionStandardCodeType)
            cO2EmissionStandardCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property MODUSValue As String
        Get
            ' "" stands in for Nothing, so the element is always present, empty when unset.
            If mODUSValueField Is Nothing Then
                Return ""
            Else
                Return mODUSValueField
            End If
        End Get
        Set(value As String)
            mODUSValueField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property MODUSUOMCode As NSPS4TMODUSUOMCodeType
        Get
            Return mODUSUOMCodeField
        End Get
        Set(value As NSPS4TMODUSUOMCodeType)
            mODUSUOMCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property ElectricalLoadCode As NSPS4TElectricalLoadCodeType
        Get
            Return electricalLoadCodeField
        End Get
        Set(value As NSPS4TElectricalLoadCodeType)
            electricalLoadCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property NoCompliancePeriodEndedIndicator As IndicatorType
        Get
            Return noCompliancePeriodEndedIndicatorField
        End Get
        Set(value As IndicatorType)
            noCompliancePeriodEndedIndicatorField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property NoCompliancePeriodEndedComment As String
        Get
            ' Same Nothing-to-"" rule, so the comment element is written even when no comment was
            ' set.
            If noCompliancePeriodEndedCommentField Is Nothing Then
                Return ""
            Else
                Return noCompliancePeriodEndedCommentField
            End If
        End Get
        Set(value As String)
            noCompliancePeriodEndedCommentField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on a list writes each item as a repeated NSPS4TCompliancePeriodData sibling with
    ''' no wrapper element. An empty list writes nothing.
    ''' </summary>
    <XmlElement("NSPS4TCompliancePeriodData")>
    Public Property NSPS4TCompliancePeriodData As List(Of NSPS4TCompliancePeriodData)
        Get
            Return nSPS4TCompliancePeriodDataField
        End Get
        Set(value As List(Of NSPS4TCompliancePeriodData))
            nSPS4TCompliancePeriodDataField = value
        End Set
    End Property

    ''' <summary>
    ''' A nested element written only when not Nothing.
    ''' </summary>
    Public Property NSPS4TFourthQuarterData As NSPS4TFourthQuarterData
        Get
            Return nSPS4TFourthQuarterDataField
        End Get
        Set(value As NSPS4TFourthQuarterData)
            nSPS4TFourthQuarterDataField = value
        End Set
    End Property

End Class
