Imports System.Xml.Serialization
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert

''' <summary>
''' One operating level of an Appendix E correlation test: the values are kept as XML text, with
''' typed views ending in an underscore, and the test runs of that level below it.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class AppECorrelationTestSummaryData

    Private operatingLevelForRunField As String
    Private meanReferenceValueField As String
    Private averageHourlyHeatInputRateField As String
    Private fFactorField As String
    Private appECorrelationTestRunDataField As List(Of AppECorrelationTestRunData) = New List(Of AppECorrelationTestRunData)

    <XmlElement(IsNullable:=False)> _
    Public Property OperatingLevelForRun() As String
        Get
            Return Me.operatingLevelForRunField
        End Get
        Set(ByVal value As String)
            Me.operatingLevelForRunField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)> _
    Public Property MeanReferenceValue() As String
        Get
            Return Me.meanReferenceValueField
        End Get
        Set(ByVal value As String)
            Me.meanReferenceValueField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)> _
    Public Property AverageHourlyHeatInputRate() As String
        Get
            Return Me.averageHourlyHeatInputRateField
        End Get
        Set(ByVal value As String)
            Me.averageHourlyHeatInputRateField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)> _
    Public Property FFactor() As String
        Get
            Return Me.fFactorField
        End Get
        Set(ByVal value As String)
            Me.fFactorField = value
        End Set
    End Property

    <XmlElement("AppECorrelationTestRunData")> _
    Public Property AppECorrelationTestRunData() As List(Of AppECorrelationTestRunData)
        Get
            Return Me.appECorrelationTestRunDataField
        End Get
        Set(ByVal value As List(Of AppECorrelationTestRunData))
            Me.appECorrelationTestRunDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Blank or unparseable text reads as Nothing; Nothing writes an empty string.
    ''' </summary>
    <XmlIgnore()> _
    Public Property OperatingLevelForRun_() As Integer?
        Get
            Dim val As Integer
            If Integer.TryParse(Me.OperatingLevelForRun, val) Then Return val
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            Me.OperatingLevelForRun = If(value.HasValue, value.Value.ToString(), String.Empty)
        End Set
    End Property

    <XmlIgnore()> _
    Public Property MeanReferenceValue_() As Decimal?
        Get
            Return ParseDecimal(Me.MeanReferenceValue)
        End Get
        Set(ByVal value As Decimal?)
            Me.MeanReferenceValue = FormatDecimal(value)
        End Set
    End Property

    <XmlIgnore()> _
    Public Property AverageHourlyHeatInputRate_() As Decimal?
        Get
            Return ParseDecimal(Me.AverageHourlyHeatInputRate)
        End Get
        Set(ByVal value As Decimal?)
            Me.AverageHourlyHeatInputRate = FormatDecimal(value)
        End Set
    End Property

    <XmlIgnore()> _
    Public Property FFactor_() As Decimal?
        Get
            Return ParseDecimal(Me.FFactor)
        End Get
        Set(ByVal value As Decimal?)
            Me.FFactor = FormatDecimal(value)
        End Set
    End Property

    Private Shared Function ParseDecimal(ByVal text As String) As Decimal?
        Dim val As Decimal
        If Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then Return val
        Return Nothing
    End Function

    Private Shared Function FormatDecimal(ByVal value As Decimal?) As String
        Return If(value.HasValue, value.Value.ToString(CultureInfo.InvariantCulture), String.Empty)
    End Function

    ''' <summary>
    ''' The level has no codes of its own; it checks the oil heat-input data of each run.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim retval As Boolean = True
        If Me.AppECorrelationTestRunData IsNot Nothing Then
            For Each run As AppECorrelationTestRunData In Me.AppECorrelationTestRunData
                If run.AppendixEHeatInputFromOilData IsNot Nothing Then
                    retval = retval And run.AppendixEHeatInputFromOilData.AreEnumValuesOK_(errorDesc)
                End If
            Next
        End If
        Return retval
    End Function
End Class

''' <summary>
''' One run of an Appendix E correlation test, with the heat input from gas or from oil.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class AppECorrelationTestRunData
    Public Property AppendixEHeatInputFromGasData() As AppendixEHeatInputFromGasData
    Public Property AppendixEHeatInputFromOilData() As AppendixEHeatInputFromOilData
End Class

''' <summary>
''' Heat input from gas for one Appendix E run: the fuel flow system that measured it.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class AppendixEHeatInputFromGasData
    Public Property MonitoringSystemID() As String
End Class

End Namespace
