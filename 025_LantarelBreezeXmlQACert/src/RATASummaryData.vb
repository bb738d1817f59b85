' Holds one summary block of an XML quality-assurance record and the list of per-run records that
' belong to it. The XML serializer reads and writes the String and enum fields directly as child
' elements. Numeric elements are kept as raw text, and the underscored Decimal properties convert
' them. Their getters parse the text with the invariant culture and return Nothing when it cannot
' be parsed. Their setters range-check the value, raise an error message and throw when it is out
' of range, and otherwise store fixed-decimal text. AreEnumValuesOK_ checks the enum codes and how
' they combine, raises a warning for each problem, and then checks every run record in turn.
Imports System.Math
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports Lantarel.Common.General
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert

#Disable Warning CS0649 ' Field 'field' is never assigned to, and will always have its default value 'value'
#Disable Warning BC42301 ' XML comment has a tag with a 'cref' attribute 'tag' that could not be resolved.


    ''' <summary>
    ''' The root element has an empty namespace, and each property below is a child element of it.
    ''' Numbers are stored as the exact text read from or written to XML, so loading a file and
    ''' saving it again keeps that text unchanged until one of the Decimal setters rewrites it.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class RATASummaryData

        ''' <summary>
        ''' The enum-typed fields are value types, so they are never Nothing and are always
        ''' serialized. Until they are assigned, they hold the enum's zero value.
        ''' </summary>
        Private operatingLevelCodeField As OperatingLevelCodeType

        ''' <summary>
        ''' Each String field holds raw element text. Nothing leaves the element out of the output,
        ''' while "" writes an empty element. The Decimal setters store "" when they are given
        ''' Nothing.
        ''' </summary>
        Private averageGrossUnitLoadField As String

        Private referenceMethodCodeField As RefMethodCodeType

        Private meanCEMValueField As String

        Private meanRATAReferenceValueField As String

        Private meanDifferenceField As String

        Private standardDeviationDifferenceField As String

        Private confidenceCoefficientField As String

        Private tValueField As String

        Private aPSIndicatorField As IndicatorType

        Private aPSCodeField As APSCodeType

        Private relativeAccuracyField As String

        Private biasAdjustmentFactorField As String

        Private cO2OrO2ReferenceMethodCodeField As CO2OrO2ReferenceMethodType

        Private stackDiameterField As String

        Private stackAreaField As String

        Private numberOfTraversePointsField As String

        Private calculatedWAFField As String

        Private defaultWAFField As String

        ''' <summary>
        ''' Each RATARunData element found under the root is added to this list during
        ''' deserialization, and AreEnumValuesOK_ walks it.
        ''' </summary>
        Private rATARunDataField As System.Collections.Generic.List(Of RATARunData)

        Public Sub New()
            MyBase.New()
            ' Creating the list here lets callers and the deserializer add runs at once. The
            ' property setter can still replace it with Nothing, which is why the validation
            ' checks for Nothing before looping.
            Me.rATARunDataField = New System.Collections.Generic.List(Of RATARunData)()
        End Sub

        Public Property OperatingLevelCode() As OperatingLevelCodeType
            Get
                Return Me.operatingLevelCodeField
            End Get
            Set(value As OperatingLevelCodeType)
                Me.operatingLevelCodeField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable:=False means a Nothing value is left out of the output instead of being
        ''' written as a nil element. The same attribute appears on each String and enum property
        ''' below.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property AverageGrossUnitLoad() As String
            Get
                Return Me.averageGrossUnitLoadField
            End Get
            Set(value As String)
                Me.averageGrossUnitLoadField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property ReferenceMethodCode() As RefMethodCodeType
            Get
                Return Me.referenceMethodCodeField
            End Get
            Set(value As RefMethodCodeType)
                Me.referenceMethodCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property MeanCEMValue() As String
            Get
                Return Me.meanCEMValueField
            End Get
            Set(value As String)
                Me.meanCEMValueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property MeanRATAReferenceValue() As String
            Get
                Return Me.meanRATAReferenceValueField
            End Get
            Set(value As String)
                Me.meanRATAReferenceValueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property MeanDifference() As String
            Get
                Return Me.meanDifferenceField
            End Get
            Set(value As String)
                Me.meanDifferenceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property StandardDeviationDifference() As String
            Get
                Return Me.standardDeviationDifferenceField
            End Get
            Set(value As String)
                Me.standardDeviationDifferenceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property ConfidenceCoefficient() As String
            Get
                Return Me.confidenceCoefficientField
            End Get
            Set(value As String)
                Me.confidenceCoefficientField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property TValue() As String
            Get
                Return Me.tValueField
            End Get
            Set(value As String)
                Me.tValueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property APSIndicator() As IndicatorType
            Get
                Return Me.aPSIndicatorField
            End Get
            Set(value As IndicatorType)
                Me.aPSIndicatorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property APSCode() As APSCodeType
            Get
                Return Me.aPSCodeField
            End Get
            Set(value As APSCodeType)
                Me.aPSCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property RelativeAccuracy() As String
            Get
                Return Me.relativeAccuracyField
            End Get
            Set(value As String)
                Me.relativeAccuracyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property BiasAdjustmentFactor() As String
            Get
                Return Me.biasAdjustmentFactorField
            End Get
            Set(value As String)
                Me.biasAdjustmentFactorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property CO2OrO2ReferenceMethodCode() As CO2OrO2ReferenceMethodType
            Get
                Return Me.cO2OrO2ReferenceMethodCodeField
            End Get
            Set(value As CO2OrO2ReferenceMethodType)
                Me.cO2OrO2ReferenceMethodCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property StackDiameter() As String
            Get
                Return Me.stackDiameterField
            End Get
            Set(value As String)
                Me.stackDiameterField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property StackArea() As String
            Get
                Return Me.stackAreaField
            End Get
            Set(value As String)
                Me.stackAreaField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property NumberOfTraversePoints() As String
            Get
                Return Me.numberOfTraversePointsField
            End Get
            Set(value As String)
                Me.numberOfTraversePointsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property CalculatedWAF() As String
            Get
                Return Me.calculatedWAFField
            End Get
            Set(value As String)
                Me.calculatedWAFField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property DefaultWAF() As String
            Get
                Return Me.defaultWAFField
            End Get
            Set(value As String)
                Me.defaultWAFField = value
            End Set
        End Property

        ''' <summary>
        ''' Because an element name is given and there is no wrapper attribute, each list item is
        ''' written as a repeated RATARunData sibling element directly under this root, with no
        ''' enclosing container element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("RATARunData")> _
        Public Property RATARunData() As System.Collections.Generic.List(Of RATARunData)
            Get
                Return Me.rATARunDataField
            End Get
            Set(value As System.Collections.Generic.List(Of RATARunData))
                Me.rATARunDataField = value
            End Set
        End Property

#Region " Enum values consistency check "

        ''' <summary>
        ''' Returns False if any check here or in any run record fails. Each failure is reported as
        ''' a warning rather than an exception, so a caller sees every problem in one pass. The
        ''' errorDesc text is passed unchanged to every message and to every run record as extra
        ''' context, and it may be Nothing.
        ''' </summary>
        Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

            ' Validity checks: This comes first so that further checks on first valid may be made without worrying about exceptions.

            Dim valid As Boolean = True

            ' An enum field can hold any integer, for example from code that casts numbers, so
            ' IsDefined confirms the value is a named member. An undefined value appears as its
            ' number in the message text.
            If Not [Enum].IsDefined(GetType(Lantarel.Breeze.XmlQACert.OperatingLevelCodeType), OperatingLevelCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0099", String.Format("OperatingLevelCode has illegal value '{0}'.", OperatingLevelCode), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' The consistency checks below compare ReferenceMethodCode to named members. If this
            ' check fails, those comparisons still run, so more warnings may follow for the same
            ' field.
            If Not [Enum].IsDefined(GetType(Lantarel.Breeze.XmlQACert.RefMethodCodeType), ReferenceMethodCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0100", String.Format("ReferenceMethodCode has illegal value '{0}'.", ReferenceMethodCode), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' APSIndicator gets only this membership test. Nothing below relates it to other
            ' fields.
            If Not [Enum].IsDefined(GetType(Lantarel.Breeze.XmlQACert.IndicatorType), APSIndicator) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0101", String.Format("APSIndicator has illegal value '{0}'.", APSIndicator), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' This membership test runs before the pairing rule below, so an undefined CO2/O2 code
            ' can produce both BXQA-0102 and BXQA-0104.
            If Not [Enum].IsDefined(GetType(Lantarel.Breeze.XmlQACert.CO2OrO2ReferenceMethodType), CO2OrO2ReferenceMethodCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0102", String.Format("CO2/O2ReferenceMethodCode has illegal value '{0}'.", CO2OrO2ReferenceMethodCode), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' Consistency checks.

            If ReferenceMethodCode = RefMethodCodeType.NA Then
                ' NA is treated as a blank reference method. NA is not in the Case list below, so
                ' it falls to Case Else. A blank code therefore also needs the CO2/O2 method to be
                ' NA, or a second warning, BXQA-0104, is raised.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0103", String.Format("ReferenceMethodCode cannot be blank."), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' The flag collects the result of both branches so that a single BXQA-0104 message
            ' covers either direction of mismatch.
            Dim CO2OrO2RefMethodInvalid As Boolean = False
            Select Case ReferenceMethodCode
                ' These seven reference methods require a CO2/O2 reference method. For example,
                ' M2H paired with CO2/O2 method NA sets the flag.
                Case RefMethodCodeType.CO2O2, RefMethodCodeType.CO2O2HB, RefMethodCodeType.CO2O2HF, RefMethodCodeType.CO2O2LB, RefMethodCodeType.CO2O2LF, RefMethodCodeType.CO2O2M2, RefMethodCodeType.M2H
                    If CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.NA Then
                        CO2OrO2RefMethodInvalid = True
                    End If

                ' Every other reference method, including NA, must have no CO2/O2 method. For
                ' example, a non-listed code paired with any CO2/O2 value other than NA sets the
                ' flag.
                Case Else
                    If CO2OrO2ReferenceMethodCode <> CO2OrO2ReferenceMethodType.NA Then
                        CO2OrO2RefMethodInvalid = True
                    End If
            End Select
            ' The warning shows both enum values in the order CO2/O2 first, then reference method.
            If CO2OrO2RefMethodInvalid Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0104", String.Format("CO2/O2ReferenceMethodCode '{0}' and ReferenceMethodCode '{1}' are inconsistent.", CO2OrO2ReferenceMethodCode, ReferenceMethodCode), {Me.GetType.Name, errorDesc})
                valid = False
            End If

            ' Recurse ===============================================================================

            ' Sub element validity tests.

            If RATARunData IsNot Nothing Then
                ' Each run record checks its own enums and receives the same errorDesc.
                For Each x As RATARunData In RATARunData
                    ' And, not AndAlso, is used here, so every run is still checked and reports
                    ' its warnings after an earlier failure. Only the combined result is False.
                    valid = valid And x.AreEnumValuesOK_(errorDesc)
                Next
            End If

            ' The result is True only when no check here and no run check failed.
            Return valid

        End Function

#End Region

#Region "Simplified numeric value accessors"

        ''' <summary>
        ''' XmlIgnore keeps the serializer from writing this Decimal view as a second element. The
        ''' data lives only in AverageGrossUnitLoad.
        ''' </summary>
        <XmlIgnore()> _
        Public Property AverageGrossUnitLoad_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' TryParse is False for Nothing, an empty string or text that does not parse, and
                ' each of these comes back as Nothing. Parsing follows the invariant culture, as
                ' does the formatting in the setter.
                If (Decimal.TryParse(Me.AverageGrossUnitLoad, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                ' Setting Nothing clears the element to "". Any other value must be within [0,
                ' 999999] before it is formatted.
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < 0) OrElse ( _
                       (value.Value > CDec(999999))) Then
                        ' The range test runs before rounding. For example, 999999.4 passes and is
                        ' stored as "999999", while 999999.6 raises BXQA-0105. The message is
                        ' raised first and the exception follows, and the stored text is left as
                        ' it was.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0105", String.Format("AverageGrossUnitLoad {0} must be between [0-999999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' F0 rounds to a whole number. For example, 150.6 is stored as "151", and the
                    ' getter later returns 151, not 150.6.
                    AverageGrossUnitLoad = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
                Else
                    ' A cleared value writes an empty element, and the getter reads it back as
                    ' Nothing.
                    Me.AverageGrossUnitLoad = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property MeanCEMValue_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' NumberStyles.Number accepts a sign, a decimal point, thousands separators and
                ' surrounding spaces, but not an exponent. So "1,234.5" gives 1234.5, while
                ' "1.2E3" gives Nothing.
                If (Decimal.TryParse(Me.MeanCEMValue, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                ' The setter accepts [-9999999999.999, 9999999999.999] and stores three decimals.
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -9999999999.999) OrElse ( _
                       (value.Value > 9999999999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0106", String.Format("MeanCEMValue {0} must be between [-9999999999.999,9999999999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' F3 rounds before storing. For example, 12.3456 is stored as "12.346", so the
                    ' getter returns 12.346, not the value that was set.
                    MeanCEMValue = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    ' This clears the element text to "", which the getter reports as Nothing.
                    Me.MeanCEMValue = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property MeanRATAReferenceValue_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' This parses the same way as MeanCEMValue_. Unparseable or missing text gives
                ' Nothing, never an exception.
                If (Decimal.TryParse(Me.MeanRATAReferenceValue, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                ' Nothing clears the element. Other values must fall within ±9999999999.999.
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -9999999999.999) OrElse ( _
                       (value.Value > 9999999999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0107", String.Format("MeanRATAReferenceValue {0} must be between [-9999999999.999,9999999999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' The text is formatted with the invariant culture, so the decimal separator
                    ' is always a period, matching the getter's parse.
                    MeanRATAReferenceValue = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.MeanRATAReferenceValue = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property MeanDifference_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' A negative stored text such as "-0.125" parses to -0.125 because
                ' NumberStyles.Number allows a leading sign.
                If (Decimal.TryParse(Me.MeanDifference, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -9999999999.999) OrElse ( _
                       (value.Value > 9999999999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0108", String.Format("MeanDifference {0} must be between [-9999999999.999,9999999999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Three decimals are kept. For example, -0.1254 is stored as "-0.125".
                    MeanDifference = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.MeanDifference = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property StandardDeviationDifference_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' The getter works as the others do. Text that does not parse gives Nothing.
                If (Decimal.TryParse(Me.StandardDeviationDifference, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -9999999999.999) OrElse ( _
                       (value.Value > 9999999999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0108", String.Format("StandardDeviationDifference {0} must be between [-9999999999.999,9999999999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' F3 formatting. For example, 2 is stored as "2.000", which parses back to 2.
                    StandardDeviationDifference = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.StandardDeviationDifference = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property ConfidenceCoefficient_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' Unparseable text gives Nothing, as in the other accessors.
                If (Decimal.TryParse(Me.ConfidenceCoefficient, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -9999999999.999) OrElse ( _
                       (value.Value > 9999999999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0109", String.Format("ConfidenceCoefficient {0} must be between [-9999999999.999,9999999999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Three decimals are stored. For example, 0.5 becomes "0.500".
                    ConfidenceCoefficient = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.ConfidenceCoefficient = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property TValue_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' The text is parsed with the invariant culture. An empty element gives Nothing.
                If (Decimal.TryParse(Me.TValue, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -999.999) OrElse ( _
                       (value.Value > 999.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0110", String.Format("TValue {0} must be between [-999.99-999.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' The range is ±999.999 and three decimals are stored. For example, 2.2622
                    ' becomes "2.262".
                    TValue = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.TValue = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property RelativeAccuracy_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' Unparseable text, including Nothing, gives Nothing.
                If (Decimal.TryParse(Me.RelativeAccuracy, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -999.99) OrElse ( _
                       (value.Value > 999.99)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0111", String.Format("Relative accuracy {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Only two decimals are kept here. For example, 7.456 is stored as "7.46", and
                    ' the range is ±999.99.
                    RelativeAccuracy = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
                Else
                    Me.RelativeAccuracy = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property BiasAdjustmentFactor_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' The text is parsed with the invariant culture. A missing element gives Nothing.
                If (Decimal.TryParse(Me.BiasAdjustmentFactor, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -99.999) OrElse ( _
                       (value.Value > 99.999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0112", String.Format("Bias Adjustment Factor {0} must be between [-99.999-99.999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' The range is ±99.999 with three decimals. For example, 1.0004 is stored as
                    ' "1.000", so the getter returns 1.
                    BiasAdjustmentFactor = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
                Else
                    Me.BiasAdjustmentFactor = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property StackDiameter_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' The getter works as the others do. Unparseable text gives Nothing.
                If (Decimal.TryParse(Me.StackDiameter, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -999.99) OrElse ( _
                       (value.Value > 999.99)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0113", String.Format("Stack diameter {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Two decimals are kept. For example, 12.345 is stored as "12.35" with
                    ' Decimal's midpoint rounding, and the range is ±999.99.
                    StackDiameter = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
                Else
                    Me.StackDiameter = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property StackArea_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' The text is parsed with the invariant culture. Empty text gives Nothing.
                If (Decimal.TryParse(Me.StackArea, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -99999.9) OrElse ( _
                       (value.Value > 99999.9)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0114", String.Format("Stack area {0} must be between [-99999.9,99999.9] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Only one decimal is kept. For example, 113.14 is stored as "113.1", and the
                    ' range is ±99999.9.
                    StackArea = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                Else
                    Me.StackArea = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property NumberOfTraversePoints_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' This returns a Decimal even though the stored value is a whole count. Text such
                ' as "12.0" parses to 12.
                If (Decimal.TryParse(Me.NumberOfTraversePoints, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < CDec(1)) OrElse ( _
                       (value.Value > CDec(99))) Then
                        ' The range is [1, 99], tested before rounding. For example, 0.6 throws
                        ' even though it would round to 1, and 99.4 passes and is stored as "99".
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0115", String.Format("NumberOfTraversePoints {0} must be between [1,99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' F0 rounds to a whole number. For example, 1.6 is stored as "2".
                    NumberOfTraversePoints = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
                Else
                    Me.NumberOfTraversePoints = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property CalculatedWAF_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' Unparseable or missing text gives Nothing.
                If (Decimal.TryParse(Me.CalculatedWAF, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -99.9999) OrElse ( _
                       (value.Value > 99.9999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0116", String.Format("CalculatedWAF {0} must be between [-99.9999,99.9999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Four decimals are kept. For example, 0.98765 is stored as "0.9877", and the
                    ' range is ±99.9999.
                    CalculatedWAF = String.Format(CultureInfo.InvariantCulture, "{0:F4}", value.Value)
                Else
                    Me.CalculatedWAF = ""
                End If
            End Set
        End Property

        <XmlIgnore()> _
        Public Property DefaultWAF_() As System.Nullable(Of Decimal)
            Get
                ' String to decimal.
                Dim _result As System.Nullable(Of Decimal)
                Dim d As Decimal
                ' This parses the same way as CalculatedWAF_, with the invariant culture and
                ' Nothing when parsing fails.
                If (Decimal.TryParse(Me.DefaultWAF, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    _result = d
                Else
                    ' Successful but parse string was invalid  or NULL case.
                    _result = Nothing
                End If

                ' Give results.
                Return _result
            End Get
            Set(value As System.Nullable(Of Decimal))
                If value.HasValue Then
                    ' Decimal to string.
                    If (value.Value < -99.9999) OrElse ( _
                       (value.Value > 99.9999)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0117", String.Format("DefaultWAF {0} must be between [-99.9999,99.9999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException
                    End If
                    ' Four decimals, as in CalculatedWAF_. For example, 1 is stored as "1.0000".
                    DefaultWAF = String.Format(CultureInfo.InvariantCulture, "{0:F4}", value.Value)
                Else
                    ' Clearing writes "", so the element is still serialized, but empty.
                    Me.DefaultWAF = ""
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
