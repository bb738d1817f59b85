Imports System.Xml.Serialization

''' <summary>
''' One fuel parameter value for an hourly fuel flow row. AreEnumValuesOK_ validates its four codes.
''' </summary>
<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class HourlyParameterFuelFlowData

    ''' <summary>
    ''' The four enum fields hold whatever number is assigned, because the setters do no checking.
    ''' An undefined value, such as one cast from an integer that no member declares, is caught only
    ''' by AreEnumValuesOK_.
    ''' </summary>
    Private parameterCodeField As HourlyParameterFuelFlowParameterCodeType
    ''' <summary>
    ''' HasValue stays False until the setter receives a value, so a new instance serializes this
    ''' element as nil.
    ''' </summary>
    Private parameterValueForFuelField As [Nullable](Of Decimal)
    ''' <summary>
    ''' The three string fields may hold Nothing. The getters supply the empty-string fallback; the
    ''' fields themselves keep Nothing.
    ''' </summary>
    Private formulaIdentifierField As String
    Private sampleTypeCodeField As SulfurSampleTypeCodeType
    Private monitoringSystemIDField As String
    Private operatingConditionCodeField As OperatingConditionCodeType
    Private segmentNumberField As String
    Private parameterUOMCodeField As HourlyParameterFuelFlowUnitsOfMeasureCodeType

    Public Property ParameterCode As HourlyParameterFuelFlowParameterCodeType
        Get
            Return parameterCodeField
        End Get
        Set(value As HourlyParameterFuelFlowParameterCodeType)
            parameterCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' With no value, the element is written with xsi:nil="true" rather than left out.
    ''' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property ParameterValueForFuel As [Nullable](Of Decimal)
        Get
            Return parameterValueForFuelField
        End Get
        Set(value As [Nullable](Of Decimal))
            parameterValueForFuelField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing reads as "", so FormulaIdentifier, MonitoringSystemID and SegmentNumber are always
    ''' written, empty when unset, and never omitted.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property FormulaIdentifier As String
        Get
            ' The field keeps Nothing and only the returned value changes. After setting either
            ' Nothing or "", the getter returns "", and the serializer writes an empty
            ' FormulaIdentifier element in both cases.
            If formulaIdentifierField Is Nothing Then
                Return ""
            Else
                Return formulaIdentifierField
            End If
        End Get
        Set(value As String)
            formulaIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' As a non-nullable value type, this element is always written, even while it still holds
    ''' novalue from the constructor.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property SampleTypeCode As SulfurSampleTypeCodeType
        Get
            Return sampleTypeCodeField
        End Get
        Set(value As SulfurSampleTypeCodeType)
            sampleTypeCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property MonitoringSystemID As String
        Get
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

    <XmlElement(IsNullable:=False)>
    Public Property OperatingConditionCode As OperatingConditionCodeType
        Get
            Return operatingConditionCodeField
        End Get
        Set(value As OperatingConditionCodeType)
            operatingConditionCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property SegmentNumber As String
        Get
            If segmentNumberField Is Nothing Then
                Return ""
            Else
                Return segmentNumberField
            End If
        End Get
        Set(value As String)
            segmentNumberField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property ParameterUOMCode As HourlyParameterFuelFlowUnitsOfMeasureCodeType
        Get
            Return parameterUOMCodeField
        End Get
        Set(value As HourlyParameterFuelFlowUnitsOfMeasureCodeType)
            parameterUOMCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Only SampleTypeCode starts at novalue. ParameterCode, OperatingConditionCode and
    ''' ParameterUOMCode start at the enum value 0, which the check below accepts only if the enum
    ''' defines it.
    ''' </summary>
    Sub New()
        ' novalue is a declared member of SulfurSampleTypeCodeType, so a new instance passes the
        ' SampleTypeCode check until an undefined number is assigned.
        sampleTypeCodeField = SulfurSampleTypeCodeType.novalue
    End Sub

    ''' <summary>
    ''' Reports every undefined code, one message each with its own BXEM number, and returns False
    ''' if any check failed. errorDesc travels with the class name as message context.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        ' status only ever moves from True to False, and no check returns early, so all four
        ' checks run on every call. For example, if OperatingConditionCode and ParameterUOMCode
        ' are both undefined, BXEM-0017 and BXEM-0019 are raised in that order and False is
        ' returned.
        Dim status As Boolean = True

        ' IsDefined compares the stored number with the enum's declared members, so a value cast
        ' from an integer that no member carries fails here.
        If Not [Enum].IsDefined(GetType(OperatingConditionCodeType), OperatingConditionCode) Then
            ' Formatting an undefined enum value yields its number, so the message shows something
            ' like '999' rather than a name. errorDesc goes into the context array even when it is
            ' Nothing.
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0017", String.Format("OperatingConditionCode has illegal value '{0}'.", OperatingConditionCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        If Not [Enum].IsDefined(GetType(HourlyParameterFuelFlowParameterCodeType), ParameterCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0018", String.Format("ParameterCode has illegal value '{0}'.", ParameterCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        If Not [Enum].IsDefined(GetType(HourlyParameterFuelFlowUnitsOfMeasureCodeType), ParameterUOMCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0019", String.Format("ParameterUOMCode has illegal value '{0}'.", ParameterUOMCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        ' This check runs last, so its message, if raised, follows any raised by the other three
        ' checks.
        If Not [Enum].IsDefined(GetType(SulfurSampleTypeCodeType), SampleTypeCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0020", String.Format("SampleTypeCode has illegal value '{0}'.", SampleTypeCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        ' The result is True only when all four codes are declared members; any raised message
        ' means False.
        Return status
    End Function

End Class
