' An XML-serializable long-term fuel flow record for one unit or stack/pipe. It holds the ID, a
' monitoring system, a period code, the fuel flow value with its unit code, a gross calorific
' value with its unit code, and total heat input. USPID and USPIDElementName work as a pair
' through XmlChoiceIdentifier: on writing, the serializer reads USPIDElementName to pick whether
' the ID goes out as a StackPipeID or a UnitID element.
Imports System.Xml.Serialization

<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class LongTermFuelFlowData

    Private uspidField As String
    Private monitoringSystemIDField As String
    Private fuelFlowPeriodCodeField As FuelPeriodCodeType
    ''' <summary>
    ''' A Decimal with no companion Specified member, so the serializer always writes it; an unset
    ''' value goes out as 0.
    ''' </summary>
    Private longTermFuelFlowValueField As Decimal
    Private longTermFuelFlowUOMCodeField As LongTermFuelFlowUOMCodeType
    Private grossCalorificValueField As String
    Private gCVUnitsOfMeasureCodeField As GCVUnitsOfMeasureCodeType
    Private totalHeatInputField As String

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
    ''' Derived from the current USPID rather than stored. If IsStackOrPipeID accepts the ID it
    ''' gives StackPipeID, and any other ID, including Nothing, gives UnitID. The setter is empty,
    ''' so whatever element name the deserializer assigns is dropped, and the getter recomputes the
    ''' name from the ID that was read.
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
            ' Nothing is reported as "", so the element is always written, empty when unset.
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
    Public Property FuelFlowPeriodCode As FuelPeriodCodeType
        Get
            Return fuelFlowPeriodCodeField
        End Get
        Set(value As FuelPeriodCodeType)
            fuelFlowPeriodCodeField = value
        End Set
    End Property

    Public Property LongTermFuelFlowValue As Decimal
        Get
            Return longTermFuelFlowValueField
        End Get
        Set(value As Decimal)
            longTermFuelFlowValueField = value
        End Set
    End Property

    Public Property LongTermFuelFlowUOMCode As LongTermFuelFlowUOMCodeType
        Get
            Return longTermFuelFlowUOMCodeField
        End Get
        Set(value As LongTermFuelFlowUOMCodeType)
            longTermFuelFlowUOMCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Text rather than Decimal, so an unset value is kept apart from zero. "" is reported for
    ''' Nothing, so an empty element is written instead of none.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property GrossCalorificValue As String
        Get
            If grossCalorificValueField Is Nothing Then
                Return ""
            Else
                Return grossCalorificValueField
            End If
        End Get
        Set(value As String)
            grossCalorificValueField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property GCVUnitsOfMeasureCode As GCVUnitsOfMeasureCodeType
        Get
            Return gCVUnitsOfMeasureCodeField
        End Get
        Set(value As GCVUnitsOfMeasureCodeType)
            gCVUnitsOfMeasureCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Same Nothing-to-"" rule as GrossCalorificValue.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property TotalHeatInput As String
        Get
            If totalHeatInputField Is Nothing Then
                Return ""
            Else
                Return totalHeatInputField
            End If
        End Get
        Set(value As String)
            totalHeatInputField = value
        End Set
    End Property

End Class
