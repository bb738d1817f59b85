Imports System.Xml.Serialization

''' <summary>
''' One sampling train of a sorbent trap. The strings have no "" fallback, so Nothing passes
''' straight to the serializer. On read, an element with xsi:nil gives Nothing.
''' </summary>
<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class SamplingTrainData

    ''' <summary>
    ''' No constructor sets any field, so every string starts as Nothing and each enum field starts
    ''' at 0.
    ''' </summary>
    Private componentIDField As String
    Private sorbentTrapSNField As String
    ''' <summary>
    ''' Measurements are kept as text. The class does no parsing or range checking, and the
    ''' serializer writes whatever string is set.
    ''' </summary>
    Private mainTrapHgField As String
    Private bTTrapHgField As String
    Private spikeTrapHgField As String
    Private spikeReferenceValueField As String
    Private totalSampleVolumeDSCMField As String
    Private referenceSFSRRatioField As String
    ''' <summary>
    ''' SamplingRatioCheckResultCode and PostLeakCheckResultCode share TestResultCodeType, so any
    ''' member valid for one is valid for the other.
    ''' </summary>
    Private samplingRatioCheckResultCodeField As TestResultCodeType
    Private hgConcentrationField As String
    Private postLeakCheckResultCodeField As TestResultCodeType
    Private percentBreakthroughField As String
    Private percentSpikeRecoveryField As String
    ''' <summary>
    ''' Like the result codes, this field starts at 0 and is never validated in this class.
    ''' </summary>
    Private trainQAStatusCodeField As TrainQAStatusCodeType
    Private sampleDamageExplanationField As String

    ''' <summary>
    ''' There is no XmlElement attribute, so Nothing leaves ComponentID out of the output.
    ''' SorbentTrapSN behaves the same way.
    ''' </summary>
    Public Property ComponentID As String
        Get
            ' The value is returned as stored, and a Nothing here is what drops the element from
            ' the output.
            Return componentIDField
        End Get
        Set(value As String)
            componentIDField = value
        End Set
    End Property

    Public Property SorbentTrapSN As String
        Get
            Return sorbentTrapSNField
        End Get
        Set(value As String)
            sorbentTrapSNField = value
        End Set
    End Property

    ''' <summary>
    ''' With IsNullable:=True, Nothing is written as an element with xsi:nil="true", not omitted.
    ''' This applies to every nullable string here, up to SampleDamageExplanation.
    ''' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property MainTrapHg As String
        Get
            ' Nothing and "" differ in the output: "" writes an empty MainTrapHg element, while
            ' Nothing writes one marked xsi:nil. Reading them back gives "" and Nothing
            ' respectively.
            Return mainTrapHgField
        End Get
        Set(value As String)
            mainTrapHgField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property BTTrapHg As String
        Get
            Return bTTrapHgField
        End Get
        Set(value As String)
            bTTrapHgField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property SpikeTrapHg As String
        Get
            Return spikeTrapHgField
        End Get
        Set(value As String)
            spikeTrapHgField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property SpikeReferenceValue As String
        Get
            Return spikeReferenceValueField
        End Get
        Set(value As String)
            spikeReferenceValueField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property TotalSampleVolumeDSCM As String
        Get
            Return totalSampleVolumeDSCMField
        End Get
        Set(value As String)
            totalSampleVolumeDSCMField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property ReferenceSFSRRatio As String
        Get
            Return referenceSFSRRatioField
        End Get
        Set(value As String)
            referenceSFSRRatioField = value
        End Set
    End Property

    ''' <summary>
    ''' The result and status codes are always written. When unset they hold value 0, which the
    ''' serializer can write only if the enum names it.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property SamplingRatioCheckResultCode As TestResultCodeType
        Get
            ' The serializer writes elements in the order the properties are declared, so this
            ' code sits between ReferenceSFSRRatio and HgConcentration. Reordering the properties
            ' changes the XML.
            Return samplingRatioCheckResultCodeField
        End Get
        Set(value As TestResultCodeType)
            samplingRatioCheckResultCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property HgConcentration As String
        Get
            ' On read, an empty HgConcentration element gives "" and an xsi:nil one gives Nothing,
            ' so callers must handle both forms of an absent value.
            Return hgConcentrationField
        End Get
        Set(value As String)
            hgConcentrationField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property PostLeakCheckResultCode As TestResultCodeType
        Get
            ' This class has no enum check, so a number that TestResultCodeType does not declare
            ' is first rejected by the serializer itself, which throws when writing an undefined
            ' enum value.
            Return postLeakCheckResultCodeField
        End Get
        Set(value As TestResultCodeType)
            postLeakCheckResultCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property PercentBreakthrough As String
        Get
            ' PercentBreakthrough and PercentSpikeRecovery are plain strings, so a value such as
            ' "5.0" or "5%" is written exactly as given.
            Return percentBreakthroughField
        End Get
        Set(value As String)
            percentBreakthroughField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property PercentSpikeRecovery As String
        Get
            Return percentSpikeRecoveryField
        End Get
        Set(value As String)
            percentSpikeRecoveryField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property TrainQAStatusCode As TrainQAStatusCodeType
        Get
            ' This element is always emitted between PercentSpikeRecovery and
            ' SampleDamageExplanation, even when no status has been assigned.
            Return trainQAStatusCodeField
        End Get
        Set(value As TrainQAStatusCodeType)
            trainQAStatusCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property SampleDamageExplanation As String
        Get
            ' This is the last element written. With Nothing it still appears, as an xsi:nil
            ' element, so every serialized train ends with SampleDamageExplanation.
            Return sampleDamageExplanationField
        End Get
        Set(value As String)
            sampleDamageExplanationField = value
        End Set
    End Property

End Class
