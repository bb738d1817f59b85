' An XML-serializable record of one hourly reading for a component. It holds a begin/end hour
' flag, the HourlyGFMReading value, an average sampling rate with its unit code, and
' HourlySFSRRatio. The numeric values are kept as strings. No property sets a default or maps
' Nothing to "", so an unset string stays Nothing.
Imports System.Xml.Serialization

<System.Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")>
<System.Diagnostics.DebuggerStepThrough()>
<System.ComponentModel.DesignerCategory("code")>
<XmlType(AnonymousType:=True)>
<XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class HourlyGFMData

    Private componentIDField As String
    Private beginEndHourFlagField As BeginEndHourFlagType
    ''' <summary>
    ''' The string getters return Nothing when unset. With IsNullable False the serializer then
    ''' leaves the element out instead of writing an empty one.
    ''' </summary>
    Private hourlyGFMReadingField As String
    Private avgHourlySamplingRateField As String
    Private samplingRateUOMField As SamplingRateUOMCodeType
    Private hourlySFSRRatioField As String

    ''' <summary>
    ''' ComponentID has no XmlElement attribute, so it is written under its property name. Nothing
    ''' leaves it out.
    ''' </summary>
    Public Property ComponentID As String
        Get
            Return componentIDField
        End Get
        Set(value As String)
            componentIDField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property BeginEndHourFlag As BeginEndHourFlagType
        Get
            Return beginEndHourFlagField
        End Get
        Set(value As BeginEndHourFlagType)
            beginEndHourFlagField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property HourlyGFMReading As String
        Get
            Return hourlyGFMReadingField
        End Get
        Set(value As String)
            hourlyGFMReadingField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property AvgHourlySamplingRate As String
        Get
            Return avgHourlySamplingRateField
        End Get
        Set(value As String)
            avgHourlySamplingRateField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property SamplingRateUOM As SamplingRateUOMCodeType
        Get
            Return samplingRateUOMField
        End Get
        Set(value As SamplingRateUOMCodeType)
            samplingRateUOMField = value
        End Set
    End Property

    <XmlElement(IsNullable:=False)>
    Public Property HourlySFSRRatio As String
        Get
            Return hourlySFSRRatioField
        End Get
        Set(value As String)
            hourlySFSRRatioField = value
        End Set
    End Property

End Class
