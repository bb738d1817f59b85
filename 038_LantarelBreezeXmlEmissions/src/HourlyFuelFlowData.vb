' An XML-serializable record of one hour of fuel flow. It holds a fuel code, a usage time,
' volumetric and mass flow rates with their units and source-of-data codes, a monitoring system ID
' and a list of nested parameter records. The rates are stored as text so the serializer writes
' exactly what was set. The underscore-suffixed XmlIgnore properties expose them as decimals,
' parsing and formatting with the invariant culture. AreEnumValuesOK_ checks the four enum-typed
' codes after the values are filled in, and reports every bad code rather than stopping at the
' first.
Imports System.Collections.Generic
Imports System.Xml.Serialization

<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class HourlyFuelFlowData

    Private fuelCodeField As HourlyFuelFlowFuelCodeType
    Private fuelUsageTimeField As [Nullable](Of Decimal)
    ''' <summary>
    ''' Held as text, not Decimal, so an unset rate can be told apart from zero; VolumetricFlowRate_
    ''' converts between the two forms.
    ''' </summary>
    Private volumetricFlowRateField As String
    Private volumetricUnitsOfMeasureCodeField As VolumetricUnitsOfMeasureType
    Private sourceOfDataVolumetricCodeField As SODVolumetricCodeType
    Private massFlowRateField As String
    Private sourceOfDataMassCodeField As SODMassCodeType
    Private monitoringSystemIDField As String
    Private hourlyParameterFuelFlowDataField As List(Of HourlyParameterFuelFlowData)

    Public Property FuelCode As HourlyFuelFlowFuelCodeType
        Get
            Return fuelCodeField
        End Get
        Set(value As HourlyFuelFlowFuelCodeType)
            fuelCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property FuelUsageTime As [Nullable](Of Decimal)
        Get
            Return fuelUsageTimeField
        End Get
        Set(value As [Nullable](Of Decimal))
            fuelUsageTimeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property VolumetricFlowRate As String
        Get
            ' Nothing is reported as "", so the serializer always finds a string and writes an
            ' empty element instead of an xsi:nil one, and VolumetricFlowRate_ sees "" instead of
            ' Nothing.
            If volumetricFlowRateField Is Nothing Then
                Return ""
            Else
                Return volumetricFlowRateField
            End If
        End Get
        Set(value As String)
            volumetricFlowRateField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property VolumetricUnitsOfMeasureCode As VolumetricUnitsOfMeasureType
        Get
            Return volumetricUnitsOfMeasureCodeField
        End Get
        Set(value As VolumetricUnitsOfMeasureType)
            volumetricUnitsOfMeasureCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property SourceOfDataVolumetricCode As SODVolumetricCodeType
        Get
            Return sourceOfDataVolumetricCodeField
        End Get
        Set(value As SODVolumetricCodeType)
            sourceOfDataVolumetricCodeField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property MassFlowRate As String
        Get
            If massFlowRateField Is Nothing Then
                Return ""
            Else
                Return massFlowRateField
            End If
        End Get
        Set(value As String)
            massFlowRateField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property SourceOfDataMassCode As SODMassCodeType
        Get
            Return sourceOfDataMassCodeField
        End Get
        Set(value As SODMassCodeType)
            sourceOfDataMassCodeField = value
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

    <XmlElement("HourlyParameterFuelFlowData")>
    Public Property HourlyParameterFuelFlowData As List(Of HourlyParameterFuelFlowData)
        Get
            Return hourlyParameterFuelFlowDataField
        End Get
        Set(value As List(Of HourlyParameterFuelFlowData))
            hourlyParameterFuelFlowDataField = value
        End Set
    End Property

    ''' <summary>
    ''' The list is created up front so callers and the deserializer can add items without a null
    ''' check. Both source-of-data codes start at novalue rather than at the enum's zero value, so a
    ''' record whose source was never set does not pass an arbitrary code.
    ''' </summary>
    Sub New()
        hourlyParameterFuelFlowDataField = New List(Of HourlyParameterFuelFlowData)()
        sourceOfDataVolumetricCodeField = SODVolumetricCodeType.novalue
        sourceOfDataMassCodeField = SODMassCodeType.novalue
    End Sub

    ''' <summary>
    ''' Each check uses Enum.IsDefined, so a value that was cast in from a number with no named
    ''' member fails, for example FuelCode set to 999 raises BXEM-0021. All four checks always run
    ''' and status only moves from True to False, so the result is True just when no message was
    ''' raised. The class name and errorDesc go with each message as context, and errorDesc may be
    ''' left as Nothing. FuelUsageTime and the text fields are not checked here.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim status As Boolean = True

        If Not [Enum].IsDefined(GetType(HourlyFuelFlowFuelCodeType), FuelCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0021", String.Format("FuelCode has illegal value '{0}'.", FuelCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        If Not [Enum].IsDefined(GetType(VolumetricUnitsOfMeasureType), VolumetricUnitsOfMeasureCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0022", String.Format("VolumetricUnitsOfMeasureCode has illegal value '{0}'.", VolumetricUnitsOfMeasureCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        If Not [Enum].IsDefined(GetType(SODVolumetricCodeType), SourceOfDataVolumetricCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0023", String.Format("SourceOfDataVolumetricCode has illegal value '{0}'.", SourceOfDataVolumetricCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If
        If Not [Enum].IsDefined(GetType(SODMassCodeType), SourceOfDataMassCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0024", String.Format("SourceOfDataMassCode has illegal value '{0}'.", SourceOfDataMassCode), New String() {Me.GetType.Name, errorDesc})
            status = False
        End If

        Return status
    End Function

    ''' <summary>
    ''' Passes the value through unchanged, with no value staying no value. XmlIgnore keeps it from
    ''' being written a second time beside FuelUsageTime.
    ''' </summary>
    <XmlIgnore()>
    Public Property FuelUsageTime_ As [Nullable](Of Decimal)
        Get
            If FuelUsageTime.HasValue Then
                Return New [Nullable](Of Decimal)(FuelUsageTime.Value)
            Else
                Return New [Nullable](Of Decimal)()
            End If
        End Get
        Set(value As [Nullable](Of Decimal))
            If value.HasValue Then
                FuelUsageTime = New [Nullable](Of Decimal)(value.Value)
            Else
                FuelUsageTime = New [Nullable](Of Decimal)()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parses with the invariant culture. "12.5" gives 12.5 under any culture. "",
    ''' Nothing and other non-numeric text give Nothing.
    ''' </summary>
    <XmlIgnore()>
    Public Property VolumetricFlowRate_ As [Nullable](Of Decimal)
        Get
            ' IsNumeric guards the parse, so "" or "abc" yields Nothing instead of an exception.
            ' NumberStyles.Any lets Parse accept a sign, an exponent or surrounding spaces, so
            ' "1.5E2" gives 150.
            If (IsNumeric(VolumetricFlowRate)) Then
                Return Decimal.Parse(VolumetricFlowRate, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(value As [Nullable](Of Decimal))
            If value.HasValue Then
                ' Written with the invariant culture, so 12.5 is stored as "12.5" under any culture.
                VolumetricFlowRate = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                ' The field then holds Nothing, which VolumetricFlowRate reports as "" and this
                ' getter reports as Nothing.
                VolumetricFlowRate = Nothing
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public Property MassFlowRate_ As [Nullable](Of Decimal)
        Get
            ' Same conversion as VolumetricFlowRate_: a numeric string is parsed with the
            ' invariant culture, and anything else, including "", gives Nothing.
            If (IsNumeric(MassFlowRate)) Then
                Return Decimal.Parse(MassFlowRate, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(value As [Nullable](Of Decimal))
            If value.HasValue Then
                ' Invariant formatting keeps the decimal point a period, so 0.75 becomes "0.75"
                ' even where the local separator is a comma.
                MassFlowRate = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                MassFlowRate = Nothing
            End If
        End Set
    End Property

End Class
