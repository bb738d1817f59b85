Imports Lantarel.Common.General
Imports System.Globalization
Namespace Lantarel.Breeze.XmlQACert

''' <summary>
''' Holds a fuel-flow-to-load baseline as XML text, with decimal views in the region below. Only the
''' three excluded-hour counts are range-checked; the other numbers accept any decimal and are only
''' rounded.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class FuelFlowToLoadBaselineData

    ''' <summary>
    ''' Free text. Nothing in the class parses or checks it.
    ''' </summary>
    Private accuracyTestNumberField As String

    ''' <summary>
    ''' Free text, like AccuracyTestNumber, and also unchecked.
    ''' </summary>
    Private pEITestNumberField As String

    Private averageFuelFlowRateField As String

    Private averageLoadField As String

    Private baselineFuelFlowToLoadRatioField As String

    ''' <summary>
    ''' Holds the enum's zero value until it is set or deserialized. AreEnumValuesOK_ flags a value
    ''' that is not one of the enum's members.
    ''' </summary>
    Private fuelFlowToLoadUOMCodeField As FuelFlowToLoadBaselineUnitsOfMeasureCodeType

    Private averageHourlyHeatInputRateField As String

    Private baselineGHRField As String

    ''' <summary>
    ''' Checked by AreEnumValuesOK_ in the same way as FuelFlowToLoadUOMCode, but independently of
    ''' it.
    ''' </summary>
    Private gHRUnitsOfMeasureCodeField As GHRUnitsOfMeasureCodeType

    ''' <summary>
    ''' The three hour counts are stored as text. Their 0 to 9999 rule is enforced only by the
    ''' underscore setters, not by these string properties or by deserialization.
    ''' </summary>
    Private numberOfHoursExcludedCofiringField As String

    Private numberOfHoursExcludedRampingField As String

    Private numberOfHoursExcludedLowRangeField As String


    ''' <summary>
    ''' With IsNullable False, Nothing leaves the element out of the XML, while "" writes an empty
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AccuracyTestNumber() As String
        Get
            Return Me.accuracyTestNumberField
        End Get
        Set(ByVal value As String)
            Me.accuracyTestNumberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property PEITestNumber() As String
        Get
            Return Me.pEITestNumberField
        End Get
        Set(ByVal value As String)
            Me.pEITestNumberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageFuelFlowRate() As String
        Get
            Return Me.averageFuelFlowRateField
        End Get
        Set(ByVal value As String)
            Me.averageFuelFlowRateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AverageLoad() As String
        Get
            Return Me.averageLoadField
        End Get
        Set(ByVal value As String)
            Me.averageLoadField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property BaselineFuelFlowToLoadRatio() As String
        Get
            Return Me.baselineFuelFlowToLoadRatioField
        End Get
        Set(ByVal value As String)
            Me.baselineFuelFlowToLoadRatioField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property FuelFlowToLoadUOMCode() As FuelFlowToLoadBaselineUnitsOfMeasureCodeType
        Get
            Return Me.fuelFlowToLoadUOMCodeField
        End Get
        Set(ByVal value As FuelFlowToLoadBaselineUnitsOfMeasureCodeType)
            Me.fuelFlowToLoadUOMCodeField = value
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
    Public Property BaselineGHR() As String
        Get
            Return Me.baselineGHRField
        End Get
        Set(ByVal value As String)
            Me.baselineGHRField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property GHRUnitsOfMeasureCode() As GHRUnitsOfMeasureCodeType
        Get
            Return Me.gHRUnitsOfMeasureCodeField
        End Get
        Set(ByVal value As GHRUnitsOfMeasureCodeType)
            Me.gHRUnitsOfMeasureCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this string directly, or reading it from XML, bypasses the 0 to 9999 check in
    ''' NumberOfHoursExcludedCofiring_. For example, "12000" is stored as given.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfHoursExcludedCofiring() As String
        Get
            Return Me.numberOfHoursExcludedCofiringField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedCofiringField = value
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
    Public Property NumberOfHoursExcludedLowRange() As String
        Get
            Return Me.numberOfHoursExcludedLowRangeField
        End Get
        Set(ByVal value As String)
            Me.numberOfHoursExcludedLowRangeField = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the two units-of-measure codes and raises one message for each illegal one. Returns
    ''' False if either failed. The string fields are not checked here.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        ' Starts True and is only ever set to False, so one illegal code is enough for a False
        ' result.
        Dim isOK As Boolean = True
        ' IsDefined accepts only declared members, so an integer cast into the enum that matches
        ' no member fails here.
        If Not [Enum].IsDefined(GetType(FuelFlowToLoadBaselineUnitsOfMeasureCodeType), Me.FuelFlowToLoadUOMCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0028", String.Format("FuelFlowToLoadUOM has illegal value '{0}.", FuelFlowToLoadUOMCode), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        ' This is a separate If rather than ElseIf, so both codes are always checked and a call
        ' can raise two messages.
        If Not [Enum].IsDefined(GetType(GHRUnitsOfMeasureCodeType), Me.GHRUnitsOfMeasureCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "BXQA-0029", String.Format("GHRUOM has illegal value '{0}.", GHRUnitsOfMeasureCode), Me.GetType().Name, errorDesc)
            isOK = False
        End If
        ' Only the two enum fields affect this result. The numeric strings are not parsed here.
        Return isOK
    End Function

#Region "Hammock"

    ''' <summary>
    ''' One decimal place: 12.34 is stored as "12.3". Unreadable, missing or empty text reads back
    ''' as Nothing, not zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AverageFuelFlowRate_() As Nullable(Of Decimal)


        Get
            ' Stays zero when parsing fails, but in that case it is not returned.
            Dim val As Decimal
            ' Parsing here and formatting in the setter both use the invariant culture, so the text
            ' reads back as written under any culture.
            Dim ok As Boolean = Decimal.TryParse(AverageFuelFlowRate, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            ' NumberStyles.Number accepts signs, spaces and thousands separators but not
            ' exponents, so "1,234.5" gives 1234.5 while "1E3" gives Nothing.
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F1 rounds to one place and also pads, so 12 is stored as "12.0".
                AverageFuelFlowRate = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
            Else
                ' An empty string rather than Nothing, so the element is still written, just
                ' empty.
                AverageFuelFlowRate = ""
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
            ' Same invariant-culture parse as AverageFuelFlowRate_. A comma is taken as a group
            ' separator, so "2345,7" reads as 23457.
            Dim ok As Boolean = Decimal.TryParse(AverageHourlyHeatInputRate, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' One decimal place, as for AverageFuelFlowRate_. There is no range check, so
                ' negative values are written too.
                AverageHourlyHeatInputRate = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
            Else
                AverageHourlyHeatInputRate = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Whole number: 85.6 is stored as "86".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AverageLoad_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Reads whatever text is present. A value set directly through AverageLoad, such as
            ' "85.6", is returned unrounded.
            Dim ok As Boolean = Decimal.TryParse(AverageLoad, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' After this, a get returns 86, not the 85.6 that was set.
                AverageLoad = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                AverageLoad = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Two decimal places: 0.1234 is stored as "0.12" and reads back as 0.12.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property BaselineFuelFlowToLoadRatio_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' The decimal keeps the text's scale, so "0.10" reads back as 0.10 with two places.
            Dim ok As Boolean = Decimal.TryParse(BaselineFuelFlowToLoadRatio, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' F2 pads as well as rounds, so 0.1 is stored as "0.10".
                BaselineFuelFlowToLoadRatio = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
            Else
                BaselineFuelFlowToLoadRatio = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Whole number: 10250.7 is stored as "10251".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property BaselineGHR_() As Nullable(Of Decimal)
        Get
            Dim val As Decimal
            ' Returns Nothing for empty text. That covers both a value cleared through this view
            ' and an empty element read from XML.
            Dim ok As Boolean = Decimal.TryParse(BaselineGHR, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' Whole-number rounding applies only to values set through this view.
                BaselineGHR = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                BaselineGHR = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hour counts take 0 to 9999 inclusive and are stored as whole numbers, so 3.7 is stored as
    ''' "4".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedCofiring_() As Nullable(Of Decimal)

        Get
            ' The getter does not apply the range. Text of "12000" already in the XML reads back
            ' as 12000 without any message.
            Dim val As Decimal
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedCofiring, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' The range is checked on the unrounded value: 9999.4 passes and is stored as
                ' "9999", while 9999.6 fails. The throw comes before any assignment, so the stored
                ' text keeps its previous value.
                If value.Value < 0 OrElse value.Value > 9999 Then
                    ' The message is raised before the exception, so it is issued even if the
                    ' caller catches the throw. Each hour field uses its own message code.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0023", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    ' The exception carries no parameter name or text, so the out-of-range value
                    ' appears only in the raised message.
                    Throw New ArgumentOutOfRangeException
                End If

                ' Rounding happens after the check, so 9999.4 passes and becomes "9999", and -0.4
                ' fails even though it would round to zero.
                NumberOfHoursExcludedCofiring = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' Nothing skips the range check entirely and clears the stored text.
                NumberOfHoursExcludedCofiring = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same range, rounding and empty-value rules as NumberOfHoursExcludedCofiring_.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedLowRange_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Parses as in the other getters, with no range check on read.
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedLowRange, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' The bounds are the same as for cofiring and are tested on the unrounded value,
                ' so 9999.5 is rejected.
                If value.Value < 0 OrElse value.Value > 9999 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0024", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    ' This is thrown before the assignment, so NumberOfHoursExcludedLowRange keeps
                    ' its previous text.
                    Throw New ArgumentOutOfRangeException
                End If

                ' For example, 12.2 passes the check and is stored as "12".
                NumberOfHoursExcludedLowRange = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' "" rather than Nothing, so the element is still written empty, and a later get
                ' returns Nothing.
                NumberOfHoursExcludedLowRange = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same range, rounding and empty-value rules as NumberOfHoursExcludedCofiring_.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NumberOfHoursExcludedRamping_() As Nullable(Of Decimal)

        Get
            Dim val As Decimal
            ' Parses as in the other getters, with no range check on read.
            Dim ok As Boolean = Decimal.TryParse(NumberOfHoursExcludedRamping, NumberStyles.Number, CultureInfo.InvariantCulture, val)
            If ok Then
                Return val
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' For example, -1 and 10000 both fail here, while 0 and 9999 pass.
                If value.Value < 0 OrElse value.Value > 9999 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0025", String.Format("Number of hours {0} must be between [0-9999] inclusive.", value.Value))
                    ' This is thrown before the assignment, so NumberOfHoursExcludedRamping keeps
                    ' its previous text.
                    Throw New ArgumentOutOfRangeException
                End If

                ' Stored as a whole number, so 3.7 is stored as "4" and reads back as 4.
                NumberOfHoursExcludedRamping = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
            Else
                ' Clearing skips the range check, and a later get returns Nothing.
                NumberOfHoursExcludedRamping = ""
            End If
        End Set
    End Property
#End Region
End Class

End Namespace
