' Defines the XML-bound classes for a quality-assurance and certification document: a root that
' holds a schema version and lists of test summary, certification event and extension/exemption
' records, plus detail classes for fuel-flow-to-load tests, linearity summaries, protocol gas and
' linearity injections. Numeric and date elements are stored as raw text so the serializer reads
' and writes them verbatim. Each is paired with an underscore-suffixed property that the
' serializer ignores, which parses that text into a typed nullable value and writes typed values
' back in a fixed format. After deserialization, callers can run AreEnumValuesOK_ to report enum
' fields holding undefined numbers through MessageRaising.
Option Explicit On
Option Strict On

Imports System
Imports Lantarel.Breeze.General
Imports System.Collections.Generic
Imports Lantarel.Common.General
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert
''' <summary>
''' Root element of the document, written with no namespace; the anonymous type means the serializer
''' derives no separate schema type name for it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
Public Class QualityAssuranceAndCert

    Private oRISCodeField As String

    Private versionField As String

    ''' <summary>
    ''' The three lists start empty rather than Nothing, so callers can Add records straight away;
    ''' assigning Nothing through a setter leaves the property Nothing.
    ''' </summary>
    Private testSummaryDataField As List(Of TestSummaryData) = New List(Of TestSummaryData)

    Private qACertificationEventDataField As List(Of QACertificationEventData) = New List(Of QACertificationEventData)

    Private testExtensionExemptionDataField As List(Of TestExtensionExemptionData) = New List(Of TestExtensionExemptionData)

    ''' <summary>
    ''' Public field written as the xsi:noNamespaceSchemaLocation attribute on the root, so every
    ''' serialized document carries this fixed path unless the caller overwrites it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="noNamespaceSchemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
    Public noNamespaceSchemaLocation As String = "C:\Program Files\PQA\ECMPS\XML\QualityAssuranceAndCert.xsd"

    ''' <summary>
    ''' The value stays a String, but the serializer handles it as xs:integer text; nothing in this
    ''' class checks that the text is numeric.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property ORISCode() As String
        Get
            Return Me.oRISCodeField
        End Get
        Set(ByVal value As String)
            Me.oRISCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Raw version text as it appears in the XML; Version_ translates it to and from the enum, and
    ''' an unset value leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    ''' <summary>
    ''' Naming the element on a List makes each item a repeated sibling element directly under the
    ''' root, with no wrapping element; an empty list writes nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TestSummaryData")> _
    Public Property TestSummaryData() As List(Of TestSummaryData)
        Get
            Return Me.testSummaryDataField
        End Get
        Set(ByVal value As List(Of TestSummaryData))
            Me.testSummaryDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("QACertificationEventData")> _
    Public Property QACertificationEventData() As List(Of QACertificationEventData)
        Get
            Return Me.qACertificationEventDataField
        End Get
        Set(ByVal value As List(Of QACertificationEventData))
            Me.qACertificationEventDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("TestExtensionExemptionData")> _
    Public Property TestExtensionExemptionData() As List(Of TestExtensionExemptionData)
        Get
            Return Me.testExtensionExemptionDataField
        End Get
        Set(ByVal value As List(Of TestExtensionExemptionData))
            Me.testExtensionExemptionDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of Version, kept out of the XML; both accessors work only through Version, so the
    ''' two never disagree.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Version_() As QASchemaVersionType_
        Get
            ' Nothing and empty text are tested first, so the Select below only sees real text.
            If String.IsNullOrEmpty(Me.Version) Then
                Return QASchemaVersionType_.Unknown
            Else
                ' Matching is exact string comparison: "1.2" gives V12, but "1.20" or " 1.2" fall
                ' through to Unknown.
                Select Case Me.Version
                    Case "1.0"
                        Return QASchemaVersionType_.V10
                    Case "1.1"
                        Return QASchemaVersionType_.V11
                    Case "1.2"
                        Return QASchemaVersionType_.V12
                    Case "1.3"
                        Return QASchemaVersionType_.V13
                    Case Else
                        Return QASchemaVersionType_.Unknown
                End Select
            End If
        End Get
        Set(ByVal value As QASchemaVersionType_)
            ' Inverse of the getter, so each known version round-trips, e.g. setting V11 stores
            ' "1.1" and reading back gives V11.
            Select Case value
                Case QASchemaVersionType_.V10
                    Me.Version = "1.0"
                Case QASchemaVersionType_.V11
                    Me.Version = "1.1"
                Case QASchemaVersionType_.V12
                    Me.Version = "1.2"
                Case QASchemaVersionType_.V13
                    Me.Version = "1.3"
                ' Unknown (or any other value) stores empty text, which the getter maps back to
                ' Unknown.
                Case Else
                    Me.Version = "" ' empty
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Numeric values are the version digits times ten, so V12 is 12; Unknown is zero, the default
    ''' of an unset enum field.
    ''' </summary>
    Public Enum QASchemaVersionType_
        Unknown = 0
        V10 = 10
        V11 = 11
        V12 = 12
        V13 = 13
        ''' <summary>
        ''' Alias with the same number as V13, so setting x1_3 writes "1.3" and reading "1.3"
        ''' returns a value equal to both names.
        ''' </summary>
        x1_3 = V13
    End Enum
End Class

''' <summary>
''' Fuel-flow-to-load test result: a test basis code plus an average difference and four hour
''' counts, each stored as text with a typed companion property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
Public Class FuelFlowToLoadTestData

    Private testBasisCodeField As TestBasisCodeType

    Private averageDifferenceField As String

    Private numberOfHoursUsedField As String

    Private numberOfHoursExcludedCofiringField As String

    Private numberOfHoursExcludedRampingField As String

    Private numberOfHoursExcludedLowRangeField As String

    ''' <summary>
    ''' Returns False when TestBasisCode holds a number the enum does not define, which can happen
    ''' when an integer is cast into the field; the failure is reported through MessageRaising with
    ''' code BXQA-0026, the class name and the optional errorDesc as context.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

        Dim isOK As Boolean = True

        ' IsDefined checks the stored number against the enum's declared members.
        If Not [Enum].IsDefined(GetType(TestBasisCodeType), Me.TestBasisCode) Then
            MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                                        "BXQA-0026", _
                                        String.Format("FuelFlowToLoad TestBasisCode has illegal value '{0}.", FirstEnumName(Me.TestBasisCode)), _
                                        New String() {Me.GetType.Name, errorDesc})
            isOK = False
        End If

        Return isOK
    End Function

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property TestBasisCode() As TestBasisCodeType
        Get
            Return Me.testBasisCodeField
        End Get
        Set(ByVal value As TestBasisCodeType)
            Me.testBasisCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageDifference() As String
        Get
            Return Me.averageDifferenceField
        End Get
        Set(ByVal value As String)
            Me.averageDifferenceField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter rounds to one decimal place, e.g. 12.345 is stored as "12.3"; Nothing stores
    ''' empty text, which the getter reads back as Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property AverageDifference_() As Decimal?
        Get
            Dim result As Decimal
            ' Nothing, empty or unparsable text gives Nothing, not zero. Parsing follows the
            ' invariant culture, as does the decimal separator the setter writes, so text reads
            ' back as written under any culture.
            If Decimal.TryParse(Me.AverageDifference, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 1 digit after decimal point
            Me.AverageDifference = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value), "")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursUsed() As String
        Get
            Return Me.numberOfHoursUsedField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursUsedField = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of NumberOfHoursUsed; the getter does not check the range, so text set directly
    ''' or read from XML is returned as parsed.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property NumberOfHoursUsed_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.NumberOfHoursUsed, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' Nothing skips the range check and clears the text below.
            If value.HasValue Then
                ' Bounds are inclusive: 0 and 9999 are accepted, while -1 or 10000 are rejected.
                If value.Value < 0 OrElse value.Value > 9999 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0030", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    ' The message is raised before the throw, and the stored text is left
                    ' unchanged because the assignment below is never reached.
                    Throw New ArgumentOutOfRangeException()
                End If
                ' F0 rounds to a whole number, e.g. 12.4 is stored as "12".
                Me.NumberOfHoursUsed = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' Empty text makes the getter return Nothing, so clearing round-trips.
                Me.NumberOfHoursUsed = "" 'empty
            End If

        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedCofiring() As String
        Get
            Return Me.numberOfHoursExcludedCofiringField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedCofiringField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as NumberOfHoursUsed_: parse with the invariant culture, accept 0 to 9999
    ''' inclusive, store whole numbers, and clear to empty text on Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property NumberOfHoursExcludedCofiring_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.NumberOfHoursExcludedCofiring, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' Each hour field raises its own message code, so a report shows which field
                    ' was out of range.
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0027", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException()
                End If
                Me.NumberOfHoursExcludedCofiring = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' empty
                Me.NumberOfHoursExcludedCofiring = ""
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedRamping() As String
        Get
            Return Me.numberOfHoursExcludedRampingField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedRampingField = value
        End Set
    End Property

    ''' <summary>
    ''' Same range, rounding and clearing rules as the other hour counts, reported under code
    ''' BXQA-0029.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property NumberOfHoursExcludedRamping_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.NumberOfHoursExcludedRamping, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0029", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException()
                End If
                Me.NumberOfHoursExcludedRamping = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' empty
                Me.NumberOfHoursExcludedRamping = ""
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedLowRange() As String
        Get
            Return Me.numberOfHoursExcludedLowRangeField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedLowRangeField = value
        End Set
    End Property

    ''' <summary>
    ''' Same range, rounding and clearing rules as the other hour counts, reported under code
    ''' BXQA-0028.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property NumberOfHoursExcludedLowRange_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.NumberOfHoursExcludedLowRange, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0028", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException()
                End If
                Me.NumberOfHoursExcludedLowRange = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' empty
                Me.NumberOfHoursExcludedLowRange = ""
            End If
        End Set
    End Property
End Class

''' <summary>
''' Linearity check at one gas level: mean measured and reference values, percent error and an
''' indicator, plus the injections that make up the level.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
Public Class LinearitySummaryData
    Private gasLevelCodeField As GasLevelCodeType

    Private meanMeasuredValueField As String

    Private meanReferenceValueField As String

    Private percentErrorField As String

    Private aPSIndicatorField As IndicatorType

    Private linearityInjectionDataField As List(Of LinearityInjectionData) = New List(Of LinearityInjectionData)

    ''' <summary>
    ''' Checks both enum fields and returns True only if both hold defined values; each bad field
    ''' raises its own message code with the class name and errorDesc as context.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

        Dim isOK As Boolean = True

        ' GasLevelCode's raw number goes into the message, while APSIndicator's value below is
        ' passed through FirstEnumName first.
        If Not [Enum].IsDefined(GetType(GasLevelCodeType), Me.GasLevelCode) Then
            MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                                        "BXQA-0031", _
                                        String.Format("GasLevelCode has illegal value '{0}.", Me.GasLevelCode), _
                                        New String() {Me.GetType.Name, errorDesc})
            ' The flag is cleared instead of returning, so APSIndicator is still checked and both
            ' problems can be reported in one call.
            isOK = False
        End If

        If Not [Enum].IsDefined(GetType(IndicatorType), Me.APSIndicator) Then
            MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                                        "BXQA-0032", _
                                        String.Format("APSIndicator has illegal value '{0}.", FirstEnumName(Me.APSIndicator)), _
                                        New String() {Me.GetType.Name, errorDesc})
            isOK = False
        End If

        ' False if either check failed.
        Return isOK
    End Function

    ''' <summary>
    ''' With no XmlElement attribute, the serializer writes this as an element named after the
    ''' property.
    ''' </summary>
    Public Property GasLevelCode() As GasLevelCodeType
        Get
            Return Me.gasLevelCodeField
        End Get
        Set(ByVal value As GasLevelCodeType)
            Me.gasLevelCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeanMeasuredValue() As String
        Get
            Return Me.meanMeasuredValueField
        End Get
        Set(ByVal value As String)
            Me.meanMeasuredValueField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps three decimals, e.g. 0.12345 is stored as "0.123"; unparsable or empty text
    ''' reads as Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property MeanMeasuredValue_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.MeanMeasuredValue, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 3 digits after decimal point
            Me.MeanMeasuredValue = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value), "")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeanReferenceValue() As String
        Get
            Return Me.meanReferenceValueField
        End Get
        Set(ByVal value As String)
            Me.meanReferenceValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Same three-decimal format as MeanMeasuredValue_, so both means share one precision.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property MeanReferenceValue_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.MeanReferenceValue, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 3 digits after decimal point
            Me.MeanReferenceValue = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value), "")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property PercentError() As String
        Get
            Return Me.percentErrorField
        End Get
        Set(ByVal value As String)
            Me.percentErrorField = value
        End Set
    End Property

    ''' <summary>
    ''' Percent error keeps one decimal, e.g. 5.04 is stored as "5.0"; Nothing stores empty text.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property PercentError_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.PercentError, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 1 digit after decimal point
            Me.PercentError = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value), "")
        End Set
    End Property

    ''' <summary>
    ''' An unset field holds the enum's default number, which AreEnumValuesOK_ checks.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property APSIndicator() As IndicatorType
        Get
            Return Me.aPSIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.aPSIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' Injections are written as repeated LinearityInjectionData elements inside this summary; the
    ''' list starts empty.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LinearityInjectionData")> _
    Public Property LinearityInjectionData() As List(Of LinearityInjectionData)
        Get
            Return Me.linearityInjectionDataField
        End Get
        Set(ByVal value As List(Of LinearityInjectionData))
            Me.linearityInjectionDataField = value
        End Set
    End Property
End Class

''' <summary>
''' One protocol gas cylinder record: level, gas type, cylinder and vendor identifiers, and an
''' expiration date kept as text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
Public Class ProtocolGasData
    ''' <summary>
    ''' Caller-owned object for attaching arbitrary data in memory; XmlIgnore keeps it out of the
    ''' XML.
    ''' </summary>
    Private mobjTag As Object = Nothing

    <Xml.Serialization.XmlIgnore()> _
    Public Property Tag() As Object
        Get
            Return mobjTag
        End Get
        Set(ByVal value As Object)
            mobjTag = value
        End Set
    End Property

    Private gasLevelCodeField As GasLevelCodeType

    Private gasTypeCodeField As String

    Private cylinderIdentifierField As String

    Private vendorIdentifierField As String

    Private expirationDateField As String

    Public Property GasLevelCode() As GasLevelCodeType
        Get
            Return Me.gasLevelCodeField
        End Get
        Set(ByVal value As GasLevelCodeType)
            Me.gasLevelCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' The gas type is kept as free text, with no enum and no check applied.
    ''' </summary>
    Public Property GasTypeCode() As String
        Get
            Return Me.gasTypeCodeField
        End Get
        Set(ByVal value As String)
            Me.gasTypeCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CylinderIdentifier() As String
        Get
            Return Me.cylinderIdentifierField
        End Get
        Set(ByVal value As String)
            Me.cylinderIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property VendorIdentifier() As String
        Get
            Return Me.vendorIdentifierField
        End Get
        Set(ByVal value As String)
            Me.vendorIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ExpirationDate() As String
        Get
            Return Me.expirationDateField
        End Get
        Set(ByVal value As String)
            Me.expirationDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of ExpirationDate; only the calendar date is kept.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ExpirationDate_() As Date?
        Get
            Dim ed As Date = Date.MinValue
            ' Date.TryParse uses the current culture's rules, so accepted text may vary by
            ' machine; Nothing, empty or unreadable text gives Nothing.
            If Date.TryParse(Me.ExpirationDate, ed) Then
                ' .Date drops any time of day present in the parsed text.
                Return ed.Date
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Date?)
            ' Writes year, month and day as zero-padded four-, two- and two-digit numbers joined
            ' by hyphens, which TryParse above reads back; Nothing stores empty text.
            Me.ExpirationDate = If(value.HasValue, String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day), "")
        End Set
    End Property
End Class

''' <summary>
''' One gas injection in a linearity check: date, hour and minute stored separately, plus measured
''' and reference values as three-decimal text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
Public Class LinearityInjectionData
    ''' <summary>
    ''' Caller-owned object attached to an injection in memory; it is never written to the XML.
    ''' </summary>
    Private mobjTag As Object = Nothing

    <Xml.Serialization.XmlIgnore()> _
    Public Property Tag() As Object
        Get
            Return mobjTag
        End Get
        Set(ByVal value As Object)
            mobjTag = value
        End Set
    End Property

    Private injectionDateField As Date

    Private injectionHourField As String

    Private injectionMinuteField As String

    Private measuredValueField As String

    Private referenceValueField As String

    ''' <summary>
    ''' Combines InjectionDate, InjectionHour and InjectionMinute into one value; the setter splits
    ''' a value back into the three fields.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property InjectionDateTime_() As Date?
        Get
            Dim hour As Integer = 0
            Dim minute As Integer = 0
            ' date portion
            Dim datePortion As Date = Me.InjectionDate
            ' Missing or non-numeric hour or minute text means the injection has no usable time,
            ' so the whole value is Nothing even if the date is set.
            If Not Integer.TryParse(Me.InjectionHour, hour) OrElse Not Integer.TryParse(Me.InjectionMinute, minute) Then
                ' if no time portion, return nothing
                Return Nothing
            ElseIf hour < 0 OrElse hour > 23 OrElse _
                    minute < 0 OrElse minute > 59 Then
                ' if time portion is out of range, return nothing
                Return Nothing
            End If
            ' Hours and minutes are added to the date, e.g. hour "7" and minute "5" give that date
            ' at 07:05.
            Return datePortion.AddHours(hour).AddMinutes(minute)
        End Get
        Set(ByVal value As Date?)
            ' Seconds and smaller parts of the value are dropped, because only the date, hour and
            ' minute are stored.
            If value.HasValue Then
                Me.InjectionDate = value.Value.Date
                ' Hour and minute are written without padding, so 07:05 becomes "7" and "5".
                Me.InjectionHour = value.Value.Hour.ToString
                Me.InjectionMinute = value.Value.Minute.ToString
            Else
                ' Nothing resets InjectionDate to the Date default; the empty hour and minute then
                ' make the getter return Nothing, so clearing round-trips.
                Me.InjectionDate = Nothing
                Me.InjectionHour = "" ' empty
                Me.InjectionMinute = "" ' empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' DataType date makes the serializer write only the calendar date part of this value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property InjectionDate() As Date
        Get
            Return Me.injectionDateField
        End Get
        Set(ByVal value As Date)
            Me.injectionDateField = value
        End Set
    End Property

    ''' <summary>
    ''' IsNullable True writes Nothing as an xsi:nil element, while the empty text from the
    ''' InjectionDateTime_ setter is written as an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property InjectionHour() As String
        Get
            Return Me.injectionHourField
        End Get
        Set(ByVal value As String)
            Me.injectionHourField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property InjectionMinute() As String
        Get
            Return Me.injectionMinuteField
        End Get
        Set(ByVal value As String)
            Me.injectionMinuteField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeasuredValue() As String
        Get
            Return Me.measuredValueField
        End Get
        Set(ByVal value As String)
            Me.measuredValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of MeasuredValue; empty or unparsable text reads as Nothing, and the setter keeps
    ''' three decimals.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property MeasuredValue_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.MeasuredValue, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 3 digit after decimal point
            Me.MeasuredValue = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value), "")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReferenceValue() As String
        Get
            Return Me.referenceValueField
        End Get
        Set(ByVal value As String)
            Me.referenceValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Same parsing and three-decimal format as MeasuredValue_, so the measured and reference
    ''' values of an injection share one precision.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ReferenceValue_() As Decimal?
        Get
            Dim result As Decimal
            If Decimal.TryParse(Me.ReferenceValue, NumberStyles.Number, CultureInfo.InvariantCulture, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Decimal?)
            ' 3 digit after decimal point
            Me.ReferenceValue = If(value.HasValue, String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value), "")
        End Set
    End Property
End Class
End Namespace
