Imports Lantarel.Common.General
Imports System.Globalization
Namespace Lantarel.Breeze.XmlQACert

''' <summary>
''' Holds the reference values for a flow-to-load check as XML text, with decimal views in the
''' region below. None of its setters limits the range of a value; they only round and format it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class FlowToLoadReferenceData

    ''' <summary>
    ''' The test number is kept as free text. No decimal view parses it, and AreEnumValuesOK_ does
    ''' not look at it.
    ''' </summary>
    Private rATATestNumberField As String

    ''' <summary>
    ''' Holds the enum's zero value until it is set or deserialized. A value that matches none of
    ''' the enum's members, such as an integer cast into it, is only caught later by
    ''' AreEnumValuesOK_.
    ''' </summary>
    Private operatingLevelCodeField As OperatingLevelCodeType

    ''' <summary>
    ''' Each numeric reading is held only as text, so the XML keeps exactly what was read from the
    ''' file or what the underscore view's setter wrote. The underscore views parse this text again
    ''' on every get.
    ''' </summary>
    Private averageGrossUnitLoadField As String

    Private averageReferenceMethodFlowField As String

    Private referenceFlowLoadRatioField As String

    Private averageHourlyHeatInputRateField As String

    Private referenceGrossHeatRateField As String

    Private calcSeparateReferenceIndicatorField As IndicatorType

    ''' <summary>
    ''' With IsNullable False, a Nothing value leaves the element out when serialized, while an
    ''' empty string writes an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property RATATestNumber() As String
        Get
            Return Me.rATATestNumberField
        End Get
        Set(ByVal value As String)
            Me.rATATestNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' With no XmlElement attribute this still serializes as an element named after the property.
    ''' </summary>
    Public Property OperatingLevelCode() As OperatingLevelCodeType
        Get
            Return Me.operatingLevelCodeField
        End Get
        Set(ByVal value As OperatingLevelCodeType)
            Me.operatingLevelCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageGrossUnitLoad() As String
        Get
            Return Me.averageGrossUnitLoadField
        End Get
        Set(ByVal value As String)
            Me.averageGrossUnitLoadField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageReferenceMethodFlow() As String
        Get
            Return Me.averageReferenceMethodFlowField
        End Get
        Set(ByVal value As String)
            Me.averageReferenceMethodFlowField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReferenceFlowLoadRatio() As String
        Get
            Return Me.referenceFlowLoadRatioField
        End Get
        Set(ByVal value As String)
            Me.referenceFlowLoadRatioField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageHourlyHeatInputRate() As String
        Get
            Return Me.averageHourlyHeatInputRateField
        End Get
        Set(ByVal value As String)
            Me.averageHourlyHeatInputRateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReferenceGrossHeatRate() As String
        Get
            Return Me.referenceGrossHeatRateField
        End Get
        Set(ByVal value As String)
            Me.referenceGrossHeatRateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CalcSeparateReferenceIndicator() As IndicatorType
        Get
            Return Me.calcSeparateReferenceIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.calcSeparateReferenceIndicatorField = value
        End Set
    End Property


    ''' <summary>
    ''' Checks both coded fields and raises one message for each illegal one. Returns False if
    ''' either failed. The string fields are not checked here.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        ' Starts True and is only ever set to False, so a single bad field is enough to make the
        ' call return False.
        Dim isOK As Boolean = True
        ' IsDefined compares against the declared members only. A numeric value with no named
        ' member, for example one cast from an out-of-range integer, fails here.
        If Not [Enum].IsDefined(GetType(OperatingLevelCodeType), Me.OperatingLevelCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0026", String.Format("OperatingLevelCode has illegal value '{0}.", OperatingLevelCode), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        ' This is not chained with ElseIf, so it runs even when the first check failed. One call
        ' can therefore raise two messages before returning False.
        If Not [Enum].IsDefined(GetType(IndicatorType), Me.CalcSeparateReferenceIndicator) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0027", String.Format("CalcSerpateReferenceIndicator has illegal value '{0}.", CalcSeparateReferenceIndicator), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        ' The string readings are never consulted, so a True result says nothing about whether
        ' they parse.
        Return isOK
    End Function

#Region "Hammock"



    ''' <summary>
    ''' Whole number: 1234.6 is stored as "1235". As elsewhere, unreadable or empty text reads back
    ''' as Nothing, and Nothing is written as an empty string.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AverageGrossUnitLoad_() As Nullable(Of Decimal)

        Get
            ' Stays zero when parsing fails, but in that case it is not returned.
            Dim val As Decimal
            ' Parsing here and formatting in the setter both use the invariant culture, so the text
            ' reads back as written under any culture.
            Dim ok As Boolean = Decimal.TryParse(AverageGrossUnitLoad, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            ' TryParse fails on Nothing, on "", and on text that NumberStyles.Number rejects, such
            ' as an exponent like "1E3". Surrounding spaces and thousands separators are accepted,
            ' so " 1,234 " reads back as 1234.
            If ok Then
                Return val
            Else
                ' In a property typed Nullable(Of Decimal), Nothing yields a value with HasValue
                ' False, not zero.
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F0 rounds to a whole number on the way to text, so a later get returns the
                ' rounded value rather than the one that was set.
                AverageGrossUnitLoad = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' Empty text makes the getter's TryParse fail, so setting Nothing reads back as
                ' Nothing.
                AverageGrossUnitLoad = ""
            End If
        End Set

    End Property


    ''' <summary>
    ''' One decimal place: 2345.67 is stored as "2345.7".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AverageHourlyHeatInputRate_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Because the group separator is accepted, text written with a comma as the decimal
            ' mark, such as "2345,7", is read as 23457 rather than failing.
            Dim ok As Boolean = Decimal.TryParse(AverageHourlyHeatInputRate, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F1 always writes one decimal place, so 2345 is stored as "2345.0".
                AverageHourlyHeatInputRate = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
            Else
                AverageHourlyHeatInputRate = ""
            End If
        End Set

    End Property

    ''' <summary>
    ''' Whole number with no range limit: 15000.8 is stored as "15001".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AverageReferenceMethodFlow_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' There is no range check on read either, so any parsable text is returned as it
            ' stands, including a negative number.
            Dim ok As Boolean = Decimal.TryParse(AverageReferenceMethodFlow, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' Negative values are formatted like any other, so -15000.8 is stored as "-15001".
                AverageReferenceMethodFlow = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                AverageReferenceMethodFlow = ""
            End If
        End Set

    End Property


    ''' <summary>
    ''' Two decimal places: 1.2345 is stored as "1.23" and reads back as 1.23.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ReferenceFlowLoadRatio_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' The decimal keeps the scale of the text, so "1.50" reads back as 1.50 with two
            ' places.
            Dim ok As Boolean = Decimal.TryParse(ReferenceFlowLoadRatio, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F2 pads as well as rounds, so 1.5 is stored as "1.50".
                ReferenceFlowLoadRatio = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
            Else
                ReferenceFlowLoadRatio = ""
            End If
        End Set

    End Property


    ''' <summary>
    ''' Whole number: 10250.7 is stored as "10251".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ReferenceGrossHeatRate_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Reads whatever text is present, including text set directly through
            ' ReferenceGrossHeatRate without rounding, so "10250.7" placed there reads back
            ' unrounded.
            Dim ok As Boolean = Decimal.TryParse(ReferenceGrossHeatRate, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' Rounding happens only here, so a whole number is guaranteed only for values
                ' written through this view.
                ReferenceGrossHeatRate = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ReferenceGrossHeatRate = ""
            End If
        End Set

    End Property

#End Region
End Class

End Namespace
