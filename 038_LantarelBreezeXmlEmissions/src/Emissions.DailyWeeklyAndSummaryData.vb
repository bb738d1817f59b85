' Defines XmlSerializer-mapped record types for daily emissions, daily fuel, daily backstop,
' weekly test summaries with their system integrity child, and summary values. Each record is read
' and written as an XML element with no namespace. Most quantities are kept as raw strings, so
' text read from XML is written back unchanged, and many getters turn Nothing into an empty string
' so the element is still emitted. Three classes hold one identifier that the serializer writes as
' either a StackPipeID or a UnitID element, chosen from the identifier text each time the choice
' property is read. SummaryValueData adds enum checks and decimal views over its string totals.
Imports System.Xml
Imports Lantarel.Breeze.XmlPrimitives
Imports Lantarel.Common.General

#Region " Daily Emission Data "

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class DailyEmissionData

    ''' <summary>
    ''' Holds the identifier text for either element name. The element name used on output is not
    ''' stored; USPIDElementName derives it from this value.
    ''' </summary>
    Private uspidField As String

    Private dateField As Date

    Private parameterCodeField As DailyEmissionParameterCodeType

    ''' <summary>
    ''' Quantities are held as text rather than numbers, so whatever string was read or assigned is
    ''' written back exactly as it is, with no parsing or reformatting in this class.
    ''' </summary>
    Private totalDailyEmissionsField As String

    Private totalCarbonBurnedField As String

    Private adjustedDailyEmissionsField As String

    Private unadjustedDailyEmissionsField As String

    Private sorbentRelatedMassEmissionsField As String

    ''' <summary>
    ''' Starts as an empty list so callers can Add without creating it first. An empty list writes
    ''' no DailyFuelData elements. Because the list carries XmlElementAttribute, its entries appear
    ''' inline as repeated sibling elements with no wrapper element.
    ''' </summary>
    Private dailyFuelDataField As New List(Of DailyFuelData)

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String))> _
    <System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String))> _
    <System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
    Public Property USPID() As String
        Get
            ' Returned as stored, with no Nothing-to-empty conversion, unlike the quantity
            ' properties below.
            Return Me.uspidField
        End Get
        Set(ByVal value As String)
            Me.uspidField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            ' The element name is recomputed from the identifier text on every read, so the
            ' serializer picks StackPipeID or UnitID purely from IsStackOrPipeID. For example, if
            ' that function returns False for the stored text, the value is written inside a
            ' UnitID element.
            If (Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID)) Then
                Return USPIDChoiceType.StackPipeID
            Else
                ' Any text not recognised as a stack or pipe ID falls to UnitID. The setter
                ' discards its value, so an element name read during deserialization is not kept;
                ' only the identifier text decides the name.
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            ' DataType "date" makes the serializer write only the calendar date, so any
            ' time-of-day part of the stored Date is dropped from the XML.
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property ParameterCode() As DailyEmissionParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As DailyEmissionParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property TotalDailyEmissions() As String
        Get
            ' Nothing becomes an empty string, so with IsNullable False the serializer still
            ' writes an empty TotalDailyEmissions element instead of omitting it. Every coalescing
            ' string getter in this file follows the same pattern.
            Return If(Me.totalDailyEmissionsField Is Nothing, "", Me.totalDailyEmissionsField)
        End Get
        Set(ByVal value As String)
            Me.totalDailyEmissionsField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property TotalCarbonBurned() As String
        Get
            Return If(Me.totalCarbonBurnedField Is Nothing, "", Me.totalCarbonBurnedField)
        End Get
        Set(ByVal value As String)
            Me.totalCarbonBurnedField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AdjustedDailyEmissions() As String
        Get
            Return If(Me.adjustedDailyEmissionsField Is Nothing, "", Me.adjustedDailyEmissionsField)
        End Get
        Set(ByVal value As String)
            Me.adjustedDailyEmissionsField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UnadjustedDailyEmissions() As String
        Get
            Return If(Me.unadjustedDailyEmissionsField Is Nothing, "", Me.unadjustedDailyEmissionsField)
        End Get
        Set(ByVal value As String)
            Me.unadjustedDailyEmissionsField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property SorbentRelatedMassEmissions() As String
        Get
            Return If(Me.sorbentRelatedMassEmissionsField Is Nothing, "", Me.sorbentRelatedMassEmissionsField)
        End Get
        Set(ByVal value As String)
            Me.sorbentRelatedMassEmissionsField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute("DailyFuelData")> _
    Public Property DailyFuelData() As List(Of DailyFuelData)
        Get
            Return Me.dailyFuelDataField
        End Get
        Set(ByVal value As List(Of DailyFuelData))
            ' Assigning Nothing removes the empty-list default; DailyFuelData then returns Nothing
            ' and no fuel elements are written.
            Me.dailyFuelDataField = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class DailyFuelData

    ''' <summary>
    ''' As an enum value type this always holds a value, defaulting to the enum's first member.
    ''' There is no companion Specified flag, so FuelCode is always serialized even if it was never
    ''' set.
    ''' </summary>
    Private fuelCodeField As HourlyOperatingFuelCodeType

    Private dailyFuelFeedField As String

    Private carbonContentUsedField As String

    Private fuelCarbonBurnedField As String

    ''' <remarks/>
    Public Property FuelCode() As HourlyOperatingFuelCodeType
        Get
            Return Me.fuelCodeField
        End Get
        Set(ByVal value As HourlyOperatingFuelCodeType)
            Me.fuelCodeField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property DailyFuelFeed() As String
        Get
            Return If(Me.dailyFuelFeedField Is Nothing, "", Me.dailyFuelFeedField)
        End Get
        Set(ByVal value As String)
            Me.dailyFuelFeedField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CarbonContentUsed() As String
        Get
            Return If(Me.carbonContentUsedField Is Nothing, "", Me.carbonContentUsedField)
        End Get
        Set(ByVal value As String)
            Me.carbonContentUsedField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property FuelCarbonBurned() As String
        Get
            Return If(Me.fuelCarbonBurnedField Is Nothing, "", Me.fuelCarbonBurnedField)
        End Get
        Set(ByVal value As String)
            Me.fuelCarbonBurnedField = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class DailyBackstopData

    ''' <summary>
    ''' Unlike the other identifier-bearing classes here, the backstop record has no choice logic
    ''' and always writes its identifier as a UnitID element.
    ''' </summary>
    Private unitIDField As String

    Private dateField As Date

    Private dailyNoxEmissionsField As String

    Private dailyHeatInputField As String

    Private dailyAverageNoxRateField As String

    Private dailyNoxExceedanceField As String

    Private cumulativeOsNoxExceedanceField As String

    ''' <remarks/>
    Public Property UnitID() As String
        Get
            Return Me.unitIDField
        End Get
        Set(ByVal value As String)
            Me.unitIDField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property DailyNoxEmissions() As String
        Get
            ' Backstop strings are returned as stored, without the empty-string substitution used
            ' elsewhere, so a Nothing value causes the element to be left out of the output.
            Return Me.dailyNoxEmissionsField
        End Get
        Set(ByVal value As String)
            Me.dailyNoxEmissionsField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property DailyHeatInput() As String
        Get
            Return Me.dailyHeatInputField
        End Get
        Set(ByVal value As String)
            Me.dailyHeatInputField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property DailyAverageNoxRate() As String
        Get
            ' With IsNullable True, a Nothing value is written as an empty element marked
            ' xsi:nil="true" instead of being omitted.
            Return Me.dailyAverageNoxRateField
        End Get
        Set(ByVal value As String)
            Me.dailyAverageNoxRateField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property DailyNoxExceedance() As String
        Get
            Return Me.dailyNoxExceedanceField
        End Get
        Set(ByVal value As String)
            Me.dailyNoxExceedanceField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property CumulativeOsNoxExceedance() As String
        Get
            ' Same nil handling as DailyAverageNoxRate: Nothing serializes as an xsi:nil element
            ' rather than disappearing.
            Return Me.cumulativeOsNoxExceedanceField
        End Get
        Set(ByVal value As String)
            Me.cumulativeOsNoxExceedanceField = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class WeeklyTestSummaryData

    Private uspidField As String

    Private dateField As Date

    ''' <summary>
    ''' Hour and Minute are strings mapped to the XML integer type, so this class writes the text as
    ''' given and never converts it to a number.
    ''' </summary>
    Private hourField As String

    Private minuteField As String

    Private componentIDField As String

    Private testTypeCodeField As TestTypeCodeType

    Private testResultCodeField As TestResultCodeType

    Private spanScaleCodeField As SpanScaleCodeType

    ''' <summary>
    ''' The child record stays Nothing until it is assigned, and while it is Nothing no
    ''' WeeklySystemIntegrityData element is written.
    ''' </summary>
    Private weeklySystemIntegrityDataField As WeeklySystemIntegrityData

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String))> _
    <System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String))> _
    <System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
    Public Property USPID() As String
        Get
            Return Me.uspidField
        End Get
        Set(ByVal value As String)
            Me.uspidField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            ' Same derivation as in DailyEmissionData: the element name follows IsStackOrPipeID
            ' applied to the current identifier text.
            If (Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID)) Then
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property Hour() As String
        Get
            Return If(Me.hourField Is Nothing, "", Me.hourField)
        End Get
        Set(ByVal value As String)
            Me.hourField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property Minute() As String
        Get
            Return If(Me.minuteField Is Nothing, "", Me.minuteField)
        End Get
        Set(ByVal value As String)
            Me.minuteField = value
        End Set
    End Property


    ''' <remarks/>
    Public Property ComponentID() As String
        Get
            ' ComponentID has no XmlElement attribute but still turns Nothing into an empty
            ' string, so an empty ComponentID element is written whenever no component was
            ' assigned.
            Return If(Me.componentIDField Is Nothing, "", Me.componentIDField)
        End Get
        Set(ByVal value As String)
            Me.componentIDField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property TestTypeCode() As TestTypeCodeType
        Get
            Return Me.testTypeCodeField
        End Get
        Set(ByVal value As TestTypeCodeType)
            Me.testTypeCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property TestResultCode() As TestResultCodeType
        Get
            Return Me.testResultCodeField
        End Get
        Set(ByVal value As TestResultCodeType)
            Me.testResultCodeField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property SpanScaleCode() As SpanScaleCodeType
        Get
            ' An enum value type with no Specified flag, so a span scale code is always written,
            ' defaulting to the first member if never set.
            Return Me.spanScaleCodeField
        End Get
        Set(ByVal value As SpanScaleCodeType)
            Me.spanScaleCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property WeeklySystemIntegrityData() As WeeklySystemIntegrityData
        Get
            Return Me.weeklySystemIntegrityDataField
        End Get
        Set(ByVal value As WeeklySystemIntegrityData)
            Me.weeklySystemIntegrityDataField = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class WeeklySystemIntegrityData

    Private gasLevelCodeField As UpscaleGasCodeType

    Private referenceValueField As String

    Private measuredValueField As String

    ''' <summary>
    ''' APSIndicator is a value type that defaults to its first member, so it is always serialized,
    ''' even when never set.
    ''' </summary>
    Private aPSIndicatorField As IndicatorType

    Private systemIntegrityErrorField As String

    ''' <remarks/>
    Public Property GasLevelCode() As UpscaleGasCodeType
        Get
            Return Me.gasLevelCodeField
        End Get
        Set(ByVal value As UpscaleGasCodeType)
            Me.gasLevelCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property ReferenceValue() As String
        Get
            Return If(Me.referenceValueField Is Nothing, "", Me.referenceValueField)
        End Get
        Set(ByVal value As String)
            Me.referenceValueField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property MeasuredValue() As String
        Get
            Return If(Me.measuredValueField Is Nothing, "", Me.measuredValueField)
        End Get
        Set(ByVal value As String)
            Me.measuredValueField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property APSIndicator() As IndicatorType
        Get
            Return Me.aPSIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.aPSIndicatorField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property SystemIntegrityError() As String
        Get
            Return If(Me.systemIntegrityErrorField Is Nothing, "", Me.systemIntegrityErrorField)
        End Get
        Set(ByVal value As String)
            Me.systemIntegrityErrorField = value
        End Set
    End Property
End Class


#End Region

#Region " Summary Value "

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class SummaryValueData

    ''' <summary>
    ''' USPID and UnitStackPipeID_ both use this field, so they always read and write the same
    ''' identifier.
    ''' </summary>
    Private uspidField As String

    Private parameterCodeField As SummaryValueParameterCodeType

    ''' <summary>
    ''' Totals are stored as text. The decimal views at the end of the class parse and format these
    ''' same fields, so assigning either form changes both.
    ''' </summary>
    Private currentReportingPeriodTotalField As String

    Private ozoneSeasonToDateTotalField As String

    Private yearToDateTotalField As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String))> _
    <System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String))> _
    <System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
    Public Property USPID() As String
        Get
            Return Me.uspidField
        End Get
        Set(ByVal value As String)
            Me.uspidField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            If (Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID)) Then
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)

        End Set
    End Property

    ''' <remarks/>
    Public Property ParameterCode() As SummaryValueParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As SummaryValueParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CurrentReportingPeriodTotal() As String
        Get
            Return If(Me.currentReportingPeriodTotalField Is Nothing, "", Me.currentReportingPeriodTotalField)
        End Get
        Set(ByVal value As String)
            Me.currentReportingPeriodTotalField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OzoneSeasonToDateTotal() As String
        Get
            Return If(Me.ozoneSeasonToDateTotalField Is Nothing, "", Me.ozoneSeasonToDateTotalField)
        End Get
        Set(ByVal value As String)
            Me.ozoneSeasonToDateTotalField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property YearToDateTotal() As String
        Get
            Return If(Me.yearToDateTotalField Is Nothing, "", Me.yearToDateTotalField)
        End Get
        Set(ByVal value As String)
            Me.yearToDateTotalField = value
        End Set
    End Property


    ''' <summary>
    ''' Validates the record's two enum-typed values and reports each failure through MessageRaising
    ''' with its own message code, the class name and the caller's errorDesc context. Both checks
    ''' run even after the first fails, so a caller sees every problem in one pass. The result is
    ''' True only when neither check failed.
    ''' </summary>
    Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

        Dim allOK As Boolean = True

        ' Enum.IsDefined catches values cast from integers that match no declared member, such as
        ' a choice or parameter code assigned from an out-of-range number.
        If (Not [Enum].IsDefined(GetType(USPIDChoiceType), Me.USPIDElementName)) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0037", String.Format("ItemElementName has illegal value '{0}'.", Me.USPIDElementName), Me.GetType().Name, errorDesc)
            allOK = False
        End If

        ' The message text and the reported value come from the enum itself, so an undefined value
        ' is reported as its underlying number.
        If (Not [Enum].IsDefined(GetType(SummaryValueParameterCodeType), Me.ParameterCode)) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0038", String.Format("ParameterCode has illegal value '{0}'.", Me.ParameterCode), Me.GetType().Name, errorDesc)
            allOK = False
        End If

        Return allOK

    End Function

#Region " Unconverted String Properties "

    ''' <summary>
    ''' Excluded from serialization; it exposes the same identifier as USPID without the choice
    ''' attributes, returning Nothing when unset.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property UnitStackPipeID_() As String
        Get
            Return uspidField
        End Get
        Set(ByVal value As String)
            uspidField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property CurrentReportingPeriodTotal_() As Nullable(Of Decimal)
        Get
            ' An unset total and an empty one both read as Nothing, so the empty element that
            ' CurrentReportingPeriodTotal writes cannot be told apart from a missing value here.
            If (String.IsNullOrEmpty(Me.currentReportingPeriodTotalField)) Then
                Return Nothing
            Else
                ' The text is parsed with the invariant culture, so it reads the same under any
                ' thread culture. Non-numeric text throws FormatException rather than yielding
                ' Nothing.
                Return Decimal.Parse(Me.currentReportingPeriodTotalField, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If (value.HasValue) Then
                ' ToString also uses the invariant culture and keeps the decimal's scale. For
                ' example, 12.50D is stored as "12.50" under any thread culture.
                Me.currentReportingPeriodTotalField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                ' Clearing to Nothing makes the string property return "" again, so the element is
                ' still written, only empty.
                Me.currentReportingPeriodTotalField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property OzoneSeasonToDateTotal_() As Nullable(Of Decimal)
        Get
            If (String.IsNullOrEmpty(Me.ozoneSeasonToDateTotalField)) Then
                Return Nothing
            Else
                ' NumberStyles.Any also accepts thousands separators, exponents, parenthesised
                ' negatives and surrounding whitespace. For example, "1,234.5" reads as 1234.5,
                ' and "(12)" reads as -12.
                Return Decimal.Parse(Me.ozoneSeasonToDateTotalField, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If (value.HasValue) Then
                ' Writing back uses plain invariant formatting. A total first read as "1,234.5"
                ' and then assigned through this setter is stored as "1234.5", so the original
                ' grouping is lost.
                Me.ozoneSeasonToDateTotalField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                Me.ozoneSeasonToDateTotalField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property YearToDateTotal_() As Nullable(Of Decimal)
        Get
            If (String.IsNullOrEmpty(Me.yearToDateTotalField)) Then
                Return Nothing
            Else
                ' Parsed the same way as the other totals; text that is not numeric throws instead
                ' of giving Nothing, so callers reading unchecked XML data must handle
                ' FormatException.
                Return Decimal.Parse(Me.yearToDateTotalField, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If (value.HasValue) Then
                Me.yearToDateTotalField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                ' Nothing clears the stored text, and YearToDateTotal then returns an empty string
                ' for serialization.
                Me.yearToDateTotalField = Nothing
            End If
        End Set
    End Property

#End Region

End Class

#End Region
