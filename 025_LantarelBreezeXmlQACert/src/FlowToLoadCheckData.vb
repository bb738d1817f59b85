' Holds one flow-to-load check as an XML-serializable record: three enum-typed elements and eight
' numeric values kept as strings, so XmlSerializer writes and reads the text exactly as it is
' held. A region of XmlIgnore'd Nullable(Of Decimal) wrappers sits on top of those string
' properties. The wrappers parse and format the text under the invariant culture. The seven hour
' wrappers also reject values outside 0–9999 by raising a warning and throwing. AreEnumValuesOK_
' is a separate check that reports, through MessageRaising, every enum element holding a value its
' type does not define.
Imports Lantarel.Common.General
Imports System.Globalization
Namespace Lantarel.Breeze.XmlQACert

''' <summary>
''' With XmlRoot naming no element, the root element takes the class name and has no namespace;
''' IsNullable:=False means the root itself is never written as xsi:nil.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class FlowToLoadCheckData

    ''' <summary>
    ''' Enum fields hold the numeric value zero until they are set or deserialized. A value that no
    ''' member declares, for example one produced by a cast, is only caught by AreEnumValuesOK_.
    ''' </summary>
    Private testBasisCodeField As TestBasisCodeType

    Private biasAdjustedIndicatorField As IndicatorType

    ''' <summary>
    ''' The numeric fields start as Nothing. With IsNullable:=False on their elements, XmlSerializer
    ''' omits a Nothing string from the output, while an empty string is written as an empty
    ''' element.
    ''' </summary>
    Private avgAbsolutePercentDiffField As String

    Private numberOfHoursField As String

    Private numberOfHoursExcludedForFuelField As String

    Private numberOfHoursExcludedRampingField As String

    Private numberOfHoursExcludedBypassField As String

    Private numberOfHoursExcludedPreRATAField As String

    Private numberOfHoursExcludedTestField As String

    Private numberOfHoursExcMainBypassField As String

    Private operatingLevelCodeField As FlowToLoadCheckOperatingLevelCodeType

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
    Public Property BiasAdjustedIndicator() As IndicatorType
        Get
            Return Me.biasAdjustedIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.biasAdjustedIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' This raw setter accepts any text. Only the AvgAbsolutePercentDiff_ wrapper normalises the
    ''' value to one decimal place.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AvgAbsolutePercentDiff() As String
        Get
            Return Me.avgAbsolutePercentDiffField
        End Get
        Set(ByVal value As String)
            Me.avgAbsolutePercentDiffField = value
        End Set
    End Property

    ''' <summary>
    ''' No range check happens here. The 0–9999 limit is enforced only by NumberOfHours_, so text
    ''' set directly or deserialized can fall outside it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHours() As String
        Get
            Return Me.numberOfHoursField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedForFuel() As String
        Get
            Return Me.numberOfHoursExcludedForFuelField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedForFuelField = value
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

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedBypass() As String
        Get
            Return Me.numberOfHoursExcludedBypassField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedBypassField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedPreRATA() As String
        Get
            Return Me.numberOfHoursExcludedPreRATAField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedPreRATAField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedTest() As String
        Get
            Return Me.numberOfHoursExcludedTestField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedTestField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcMainBypass() As String
        Get
            Return Me.numberOfHoursExcMainBypassField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcMainBypassField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OperatingLevelCode() As FlowToLoadCheckOperatingLevelCodeType
        Get
            Return Me.operatingLevelCodeField
        End Get
        Set(ByVal value As FlowToLoadCheckOperatingLevelCodeType)
            Me.operatingLevelCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Runs all three checks rather than stopping at the first failure, so every bad value is
    ''' reported. Returns False if any check failed; errorDesc is passed unchanged to each message.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim isOK As Boolean = True
        If Not [Enum].IsDefined(GetType(TestBasisCodeType), Me.TestBasisCode) Then
            ' An undefined enum value formats as its number, so the message shows the raw integer
            ' that failed the check.
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0016", String.Format("TestBasisCode has illegal value '{0}.", TestBasisCode), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        If Not [Enum].IsDefined(GetType(IndicatorType), Me.BiasAdjustedIndicator) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0017", String.Format("BiasAdjustIndicator has illegal value '{0}.", BiasAdjustedIndicator), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        If Not [Enum].IsDefined(GetType(FlowToLoadCheckOperatingLevelCodeType), Me.OperatingLevelCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0018", String.Format("OperatingLevelCode has illegal value '{0}.", OperatingLevelCode), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        Return isOK
    End Function


#Region "Hammock"
    ''' <summary>
    ''' XmlIgnore keeps these typed views out of the XML. They read and write through the string
    ''' properties, so both views always agree.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AvgAbsolutePercentDiff_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Decimal.TryParse uses the invariant culture, as does String.Format in the setter, so
            ' text reads back as written under any culture. Empty, missing or
            ' non-numeric text gives Nothing, not zero.
            Dim ok As Boolean = Decimal.TryParse(AvgAbsolutePercentDiff, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            ' NumberStyles.Number allows surrounding whitespace, a leading or trailing sign, comma
            ' thousands separators and a decimal point, but no exponent. For example, "1,234.5"
            ' parses to 1234.5, while "1E3" fails and gives Nothing.
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F1 rounds to one decimal place, so setting 12.34 stores "12.3", and reading the
                ' property back returns 12.3 rather than the value that was set.
                AvgAbsolutePercentDiff = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
            Else
                ' Clearing the value stores an empty string rather than Nothing, so the element is
                ' still written, as an empty element, and the getter reads it back as Nothing.
                AvgAbsolutePercentDiff = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHours_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' The getter applies no range check: deserialized text such as "12000" reads back as
            ' 12000 without any message.
            Dim ok As Boolean = Decimal.TryParse(NumberOfHours, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' Both bounds are inclusive, and the check runs on the unrounded value. So 9999
                ' passes, but 9999.4 is rejected even though F0 would have written "9999".
                ' Likewise, -0.4 is rejected.
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' Unlike the enum check, this message passes no class name or errorDesc. The
                    ' warning is raised first, then the exception ends the setter before the
                    ' assignment, so the stored text keeps its previous value.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0019", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                ' F0 writes a whole number, so a fractional hour count is rounded before storage.
                ' For example, 12.6 is stored as "13".
                NumberOfHours = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHours = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedBypass_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Text that the setter would never produce, such as "1.5" set through the raw
            ' property, still reads back here as 1.5.
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedBypass, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' Each hour wrapper raises its own message code (0019 through 0025), so the
                    ' code, not the shared message text, identifies which field failed.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0020", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                ' Formatting uses the invariant culture, matching the parse in the getter, so the
                ' stored text has no culture-specific separators.
                NumberOfHoursExcludedBypass = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHoursExcludedBypass = ""
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedForFuel_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedForFuel, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' A value rejected here leaves NumberOfHoursExcludedForFuel unchanged, so
                    ' callers that catch the exception keep the earlier text.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0021", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                NumberOfHoursExcludedForFuel = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHoursExcludedForFuel = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedPreRATA_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedPreRATA, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' The range is checked before any conversion to text, so an invalid value
                    ' never reaches the serialized string.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0022", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                NumberOfHoursExcludedPreRATA = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHoursExcludedPreRATA = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedRamping_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedRamping, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' Negative values are rejected, so a ramping count can never be written with a
                    ' sign, even though the getter would accept one.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0023", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                NumberOfHoursExcludedRamping = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHoursExcludedRamping = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedTest_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedTest, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' The same 0–9999 bound applies to every hour wrapper. Changing it means
                    ' changing the check and the message text in all seven setters.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0024", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                NumberOfHoursExcludedTest = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                NumberOfHoursExcludedTest = ""
            End If
        End Set
    End Property


    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcMainBypass_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcMainBypass, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' ArgumentOutOfRangeException is thrown without a parameter name or message,
                    ' so callers depend on the raised warning to learn the offending value.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0025", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    Throw New ArgumentOutOfRangeException
                End If

                NumberOfHoursExcMainBypass = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' As with the other wrappers, Nothing maps to an empty string, which keeps the
                ' element present in the XML and reads back as Nothing.
                NumberOfHoursExcMainBypass = ""
            End If
        End Set
    End Property

#End Region

End Class

End Namespace
