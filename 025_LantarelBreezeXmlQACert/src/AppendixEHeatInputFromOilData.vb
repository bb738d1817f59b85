' Holds one set of heat-input-from-oil figures as XML-serializable text and unit-code enums. It
' also offers XmlIgnore'd Decimal? wrappers that parse and format those same backing strings.
' Callers set numbers through the wrappers so the text gets a fixed number of decimals and
' invariant-culture digits. XmlSerializer reads and writes only the plain string and enum
' properties. AreEnumValuesOK_ then checks the enum codes and cross-checks them against which
' numbers are filled in. It reads the numbers through the wrappers, so text that does not parse
' counts as blank in every check.
Option Explicit On
Option Strict On
Imports System.Xml.Serialization
Imports System.Globalization


Imports Lantarel.Common.General
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.XmlQACert

    ''' <summary>
    ''' Appendix E Heat Input From Oil Data 
    ''' 
    ''' Use internal properties when setting values!
    ''' </summary>
    <Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class AppendixEHeatInputFromOilData

        ''' <summary>
        ''' Backing store for MonitoringSystemID, which has no Decimal? wrapper and is passed
        ''' through exactly as given.
        ''' </summary>
        Private monitoringSystemIDField As String

        ''' <summary>
        ''' Numeric values are stored as text so the XML carries exactly the digits the wrappers
        ''' formatted. OilMass_, OilGCV_, OilHeatInput_, OilVolume_ and OilDensity_ are the parsed
        ''' view of these string fields.
        ''' </summary>
        Private oilMassField As String

        Private oilGCVField As String

        ''' <summary>
        ''' Enum fields that are never set, or are absent from the XML, hold the enum's zero value.
        ''' Only AreEnumValuesOK_ reports a value that matches no declared member.
        ''' </summary>
        Private oilGCVUnitsOfMeasureCodeField As GCVUnitsOfMeasureCodeType

        Private oilHeatInputField As String

        Private oilVolumeField As String

        Private oilVolumeUnitsOfMeasureCodeField As VolumeUnitsOfMeasureCodeType

        Private oilDensityField As String

        Private oilDensityUnitsOfMeasureCodeField As DensityUnitsOfMeasureCodeType

#Region "AreEnumValuesOK"

        ''' <summary>
        ''' Runs every check without stopping at the first failure, so one call raises a warning for
        ''' each problem found. It returns True only when none failed. errorDesc is passed with the
        ''' type name as context on each message and may be Nothing.
        ''' </summary>
        Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

            Dim retval As Boolean = True

            ' Enum.IsDefined catches an integer converted into the enum type that matches no
            ' declared member. Such values can come from a cast in calling code.
            If Not [Enum].IsDefined(GetType(GCVUnitsOfMeasureCodeType), Me.OilGCVUnitsOfMeasureCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0009", String.Format("OilGCVUnitsOfMeasure has illegal value '{0}.", Me.OilGCVUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                retval = False
            End If

            If Not [Enum].IsDefined(GetType(VolumeUnitsOfMeasureCodeType), Me.OilVolumeUnitsOfMeasureCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0010", String.Format("OilVolumeUnitsOfMeasureCode has illegal value '{0}.", Me.OilVolumeUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                retval = False
            End If

            If Not [Enum].IsDefined(GetType(DensityUnitsOfMeasureCodeType), Me.OilDensityUnitsOfMeasureCode) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0011", String.Format("OilDensityUnitsOfMeasureCode has illegal value '{0}.", Me.OilDensityUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                retval = False
            End If

            ' Any GCV unit other than BTULB requires the mass to be blank. For example, with a
            ' different GCV code and OilMass text "12.5", OilMass_ parses to 12.5 and BXQA-0012 is
            ' raised. With OilMass text "abc", OilMass_ is Nothing and the check passes.
            If Me.OilGCVUnitsOfMeasureCode <> GCVUnitsOfMeasureCodeType.BTULB Then
                If Me.OilMass_.HasValue Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0012", String.Format("Oil mass rate should be blank if GCV units of oil is volumetric '{0}'.", Me.OilGCVUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                    retval = False
                End If
            End If

            ' Only the Not_Used code forbids a volume. A real volume unit with a blank volume is
            ' not flagged anywhere in this method.
            If Me.OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.Not_Used Then
                If Me.OilVolume_.HasValue Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0013", String.Format("Oil volumetric rate should be blank if volumetric units '{0}' of measure code is not used.", Me.OilVolumeUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                    retval = False
                End If
            End If

            ' Same rule as the volume check: Not_Used density units require OilDensity_ to read
            ' back as Nothing.
            If Me.OilDensityUnitsOfMeasureCode = DensityUnitsOfMeasureCodeType.Not_Used Then
                If Me.OilDensity_.HasValue Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0014", String.Format("Oil density should be blank if density units '{0}' of measure code is not used.", Me.OilDensityUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                    retval = False
                End If
            End If

            ' Starts True, so density codes not listed in the Select, such as Not_Used, impose no
            ' volume unit. Each listed density code demands one volume code. For example, LBGAL
            ' with a BBL volume sets this to False and leads to BXQA-0015.
            Dim volumeMatchesDensity As Boolean = True
            Select Case Me.OilDensityUnitsOfMeasureCode
                Case DensityUnitsOfMeasureCodeType.LBBBL
                    volumeMatchesDensity = (Me.OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.BBL)
                Case DensityUnitsOfMeasureCodeType.LBGAL
                    volumeMatchesDensity = (Me.OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.GAL)
                Case DensityUnitsOfMeasureCodeType.LBM3
                    volumeMatchesDensity = (Me.OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.M3)
                Case DensityUnitsOfMeasureCodeType.LBSCF
                    volumeMatchesDensity = (Me.OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.SCF)
            End Select

            If Not volumeMatchesDensity Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0015", String.Format("Volumetric units of measurement '{0}' don't match density units of measurement.", Me.OilVolumeUnitsOfMeasureCode, Me.OilDensityUnitsOfMeasureCode), New String() {Me.GetType().Name, errorDesc})
                retval = False
            End If

            ' False if any single check above failed; each failure has already raised its own
            ' warning.
            Return retval

        End Function

#End Region

#Region "BreezePropExtensions"
        'Only the units that need special treatment are handled here.
        'The others are OK as defined in the schema.

        ''' <summary>
        ''' Oil Mass ("bo")
        ''' Use this as a Nullable type (value, null, no value)
        ''' Add values with one decimal place
        ''' </summary>
        <XmlIgnore()> _
        Public Property OilMass_ As Decimal?
            Get
                ' Blank, Nothing or unparseable text all read back as Nothing. Parsing and
                ' formatting both use the invariant culture.
                Dim val As Decimal
                If Decimal.TryParse(Me.OilMass, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' F1 rounds to one decimal place, so setting 12.34 stores "12.3" and the
                    ' getter then returns 12.3, not the value set. F1 writes no group separators,
                    ' so the text always parses back under NumberStyles.Number.
                    Me.OilMass = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                Else
                    ' Nothing is stored as an empty string rather than Nothing. The serializer
                    ' therefore still writes the element, empty, instead of omitting it.
                    Me.OilMass = String.Empty
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gross Caloric Value of Oil  ("Hobo")
        ''' Use this as a Nullable type (value, null, no value)
        ''' Add values with one decimal place
        ''' </summary>
        <XmlIgnore()> _
        Public Property OilGCV_ As Decimal?
            Get
                Dim val As Decimal
                ' Same parse rules as OilMass_. Blank or unparseable text yields Nothing.
                If Decimal.TryParse(Me.OilGCV, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Rounded to one decimal with invariant digits, as in OilMass_.
                    Me.OilGCV = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                Else
                    Me.OilGCV = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Heat Input From Oil  ("HIoil")
        ''' Use this as a Nullable type (value, null, no value)
        ''' Add values with one decimal place
        ''' </summary>
        <XmlIgnore()> _
        Public Property OilHeatInput_ As Decimal?
            Get
                Dim val As Decimal
                ' Same invariant-culture parse as the other wrappers. Nothing means blank or
                ' unparseable.
                If Decimal.TryParse(Me.OilHeatInput, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Stored with one decimal; 1234.56 becomes "1234.6".
                    Me.OilHeatInput = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                Else
                    Me.OilHeatInput = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Oil Volume ("OilUsed")
        ''' Use this as a Nullable type (value, null, no value)
        ''' Add values with one decimal place
        ''' </summary>
        <XmlIgnore()> _
        Public Property OilVolume_ As Decimal?
            Get
                Dim val As Decimal
                ' AreEnumValuesOK_ relies on this returning Nothing for blank text when the volume
                ' units are Not_Used.
                If Decimal.TryParse(Me.OilVolume, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' One decimal place, invariant culture; Nothing clears to an empty string.
                    Me.OilVolume = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                Else
                    Me.OilVolume = String.Empty
                End If
            End Set
        End Property


        ''' <summary>
        ''' Oil Density  ("Doil")
        ''' Use this as a Nullable type (value, null, no value)
        ''' Add values with six decimal places
        ''' </summary>
        <XmlIgnore()> _
        Public Property OilDensity_ As Decimal?
            Get
                Dim val As Decimal
                ' AreEnumValuesOK_ uses this getter for the density-is-blank check under Not_Used
                ' units.
                If Decimal.TryParse(Me.OilDensity, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Density keeps six decimals instead of one, so 0.1234567 is stored as
                    ' "0.123457".
                    Me.OilDensity = String.Format(CultureInfo.InvariantCulture, "{0:F6}", value.Value)
                Else
                    Me.OilDensity = String.Empty
                End If
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Carries no XmlElement attribute, so the serializer uses the property name as the element
        ''' name with default settings.
        ''' </summary>
        Public Property MonitoringSystemID() As String
            Get
                Return Me.monitoringSystemIDField
            End Get
            Set(value As String)
                Me.monitoringSystemIDField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable:=False means a Nothing value is left out of the XML rather than written as a
        ''' nil element. An empty string is still written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilMass() As String
            Get
                Return Me.oilMassField
            End Get
            Set(value As String)
                Me.oilMassField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilGCV() As String
            Get
                Return Me.oilGCVField
            End Get
            Set(value As String)
                Me.oilGCVField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized through the enum type. A value outside its members is caught only by
        ''' AreEnumValuesOK_, not by this setter.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilGCVUnitsOfMeasureCode() As GCVUnitsOfMeasureCodeType
            Get
                Return Me.oilGCVUnitsOfMeasureCodeField
            End Get
            Set(value As GCVUnitsOfMeasureCodeType)
                Me.oilGCVUnitsOfMeasureCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilHeatInput() As String
            Get
                Return Me.oilHeatInputField
            End Get
            Set(value As String)
                Me.oilHeatInputField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilVolume() As String
            Get
                Return Me.oilVolumeField
            End Get
            Set(value As String)
                Me.oilVolumeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilVolumeUnitsOfMeasureCode() As VolumeUnitsOfMeasureCodeType
            Get
                Return Me.oilVolumeUnitsOfMeasureCodeField
            End Get
            Set(value As VolumeUnitsOfMeasureCodeType)
                Me.oilVolumeUnitsOfMeasureCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilDensity() As String
            Get
                Return Me.oilDensityField
            End Get
            Set(value As String)
                Me.oilDensityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property OilDensityUnitsOfMeasureCode() As DensityUnitsOfMeasureCodeType
            Get
                Return Me.oilDensityUnitsOfMeasureCodeField
            End Get
            Set(value As DensityUnitsOfMeasureCodeType)
                Me.oilDensityUnitsOfMeasureCodeField = value
            End Set
        End Property

    End Class

End Namespace
