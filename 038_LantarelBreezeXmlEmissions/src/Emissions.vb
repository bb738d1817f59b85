' Maps an emissions report in XML to serializable objects and back. Emissions is the root: it
' holds header text such as year, quarter and schema version, plus ten lists of records, one per
' record kind, each written as repeated elements. DailyTestSummaryData is one item of its
' DailyTestSummaryData list and owns DailyCalibrationData items; DerivedHourlyValueData is a
' further record shape. Members ending in an underscore are XmlIgnore and never reach the XML;
' they convert the stored text and codes into dates, decimals, booleans and version numbers, and
' back. Each record class has an AreEnumValuesOK_ that raises an error message for every code
' outside its enum instead of throwing.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General

''' <summary>
''' One daily test summary record: the test's date, hour and minute, the unit or stack/pipe ID, the
''' system and component IDs, three enum codes, and the calibration data found under it. The time of
''' the test is split over Date, Hour and Minute elements; DateHourMinute_ joins and splits them.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class DailyTestSummaryData

    ''' <summary>
    ''' This field and the next two back XmlIgnore properties, so their values live only in memory
    ''' and are lost when the object is written out and read back.
    ''' </summary>
    Private mCedarCalTimestamp_ As Date
    Private mCedarCalDahsTimestamp_ As Date
    Private mCedarCalRecordIDs_ As String
    Private uspidField As String
    Private dateField As Date
    Private hourField As String
    Private minuteField As String
    Private monitoringSystemIDField As String
    Private componentIDField As String
    Private testTypeCodeField As TestTypeCodeType
    Private testResultCodeField As TestResultCodeType
    Private spanScaleCodeField As SpanScaleCodeType
    ''' <summary>
    ''' Created in the constructor, so it is not Nothing on a new object unless a caller assigns
    ''' Nothing through the DailyCalibrationData property.
    ''' </summary>
    Private dailyCalibrationDataField As List(Of DailyCalibrationData)

    Public Sub New()
        MyBase.New()
        ' Creating the list here lets DailyCalibrationData_'s setter call Add on a fresh object
        ' without first checking for Nothing.
        Me.dailyCalibrationDataField = New List(Of DailyCalibrationData)
    End Sub

    ''' <summary>
    ''' Tests four enum-typed values with Enum.IsDefined, which catches numbers stored in an enum
    ''' field that match no declared member. A failed check raises its own error message and sets rc
    ''' to False but does not return, so one call can report up to four problems; the result is True
    ''' only when all four pass. Each message carries the class name, the test's timestamp, the
    ''' component ID and the caller's errorDesc.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim rc As Boolean = True

        ' These items in the XML are of type String since the Emissions schema must support
        ' legacy data from Version 8 of CEM-DATA which allowed more values than are defined in
        ' the schemas below.

        ' ItemElementName 

        If Not System.Enum.IsDefined(GetType(USPIDChoiceType), USPIDElementName) Then
            ' The value tested here is not a stored field: the USPIDElementName getter works it
            ' out from USPID on every read.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0029", _
                                        String.Format("ItemElementName has illegal value '{0}'.", USPIDElementName), _
                                        Me.GetType().Name, "TStamp=" & DateHourMinute_, "CID=" & CID_(), errorDesc)
            rc = False
        End If

        ' SpanScaleCode, TestResultCode and TestTypeCode are read straight from their fields, so
        ' any integer assigned to them reaches these checks as it was stored.
        If Not System.Enum.IsDefined(GetType(SpanScaleCodeType), SpanScaleCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0030", _
                                        String.Format("SpanScaleCode has illegal value '{0}'.", SpanScaleCode), _
                                        Me.GetType().Name, "TStamp=" & DateHourMinute_, "CID=" & CID_(), errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(TestResultCodeType), TestResultCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0031", _
                                        String.Format("TestResultCode has illegal value '{0}'.", TestResultCode), _
                                        Me.GetType().Name, "TStamp=" & DateHourMinute_, "CID=" & CID_(), errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(TestTypeCodeType), TestTypeCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0032", _
                                        String.Format("TestTypeCode has illegal value '{0}'.", TestTypeCode), _
                                        Me.GetType().Name, "TStamp=" & DateHourMinute_, "CID=" & CID_(), errorDesc)
            rc = False
        End If

        Return rc

    End Function

    ''' <summary>
    ''' Always a string, because the ComponentID getter turns an unset ID into an empty string; the
    ''' messages above print it after "CID=".
    ''' </summary>
    Public Function CID_() As String
        Return ComponentID
    End Function

    ''' <summary>
    ''' Joins Date with the Hour and Minute text. Hour or Minute text that is empty or not an
    ''' integer counts as 0. For example, a Date at midnight with Hour "13" and Minute "5" gives
    ''' 13:05 that day, while Hour "" and Minute "30" gives 00:30. The parts are added, not
    ''' range-checked, so Minute "90" moves the time forward by 1 hour 30 minutes.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DateHourMinute_() As Date
        Get

            ' The brackets are needed because Date is a Visual Basic keyword; this reads the Date
            ' property, which holds only the day.
            Dim dt As Date = Me.[Date]
            Dim Hr As Integer = 0
            Dim Min As Integer = 0
            ' The results of TryParse are ignored: on failure the target is set to 0, and that 0
            ' is the value then added.
            Integer.TryParse(Hour, Hr)
            Integer.TryParse(Minute, Min)

            Return dt.AddHours(Hr).AddMinutes(Min)

        End Get
        Set(ByVal value As Date)
            ' Only the day goes into Date, and Hour and Minute are written without padding, so
            ' seconds are dropped. For example, 07:05:30 is stored as Hour "7" and Minute "5", and
            ' reading the property back gives 07:05:00.
            Me.[Date] = value.Date
            Hour = CStr(value.Hour)
            Minute = CStr(value.Minute)
        End Set
    End Property

    ''' <summary>
    ''' A second name for USPID. It is XmlIgnore, so the ID is written only once, through USPID.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnitStackPipeID_() As String
        Get
            Return USPID
        End Get
        Set(ByVal value As String)
            USPID = value
        End Set
    End Property

    ''' <summary>
    ''' Held only in memory, like the two properties after it; none of the three is read by other
    ''' code in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CedarCalTimestamp_() As Date
        Get
            Return mCedarCalTimestamp_
        End Get
        Set(ByVal value As Date)
            mCedarCalTimestamp_ = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CedarCalDahsTimestamp_() As Date
        Get
            Return mCedarCalDahsTimestamp_
        End Get
        Set(ByVal value As Date)
            mCedarCalDahsTimestamp_ = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CedarCalRecordIDs_() As String
        Get
            Return mCedarCalRecordIDs_
        End Get
        Set(ByVal value As String)
            mCedarCalRecordIDs_ = value
        End Set
    End Property

    ''' <summary>
    ''' Treats DailyCalibrationData as a list of at most one item. Get returns Nothing when the list
    ''' is Nothing or empty. With more than one item it raises an error message with the count but
    ''' still returns the first item. Set adds value to an empty list and otherwise overwrites item
    ''' 0, so it never makes the list longer than one item.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DailyCalibrationData_() As DailyCalibrationData
        Get
            If (Me.DailyCalibrationData Is Nothing) OrElse (DailyCalibrationData.Count = 0) Then
                Return Nothing
            Else
                ' More than one item is reported but does not stop the read; items after the first
                ' stay in the list and are not returned here.
                If DailyCalibrationData.Count <> 1 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0003", _
                                                "DailyTestSummaryData has multiple DailyCalibrationData entries.", _
                                                "Count=" & CStr(DailyCalibrationData.Count))
                End If
                Return DailyCalibrationData(0)
            End If
        End Get
        Set(ByVal value As DailyCalibrationData)
            ' The setter uses the list without a Nothing check, so it relies on the list the
            ' constructor creates.
            If DailyCalibrationData.Count = 0 Then
                DailyCalibrationData.Add(value)
            Else
                DailyCalibrationData(0) = value
            End If
        End Set
    End Property

    ' This hack makes UnitID xml element map into USPID public property. This was done to 
    ' support duplicate enum value serialization
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)), _
     System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String))> _
    <System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
    Public Property USPID() As String
        Get
            ' The same string is written either as a StackPipeID element or as a UnitID element;
            ' XmlChoiceIdentifier makes the serializer take the element name from
            ' USPIDElementName.
            Return Me.uspidField
        End Get
        Set(ByVal value As String)
            Me.uspidField = value
        End Set
    End Property

    ' This hack added to support USPID serialization via the enumeration class.
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            ' The element name depends only on the ID text, so changing USPID can change which of
            ' the two elements is written. When IsStackOrPipeID accepts the ID it is written as
            ' StackPipeID; any other ID is written as UnitID.
            If Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID) Then
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)
            ' This worked when USPIDElement was generated by the XSD file. However,
            ' the 'choice' parameters must be in the schema. Otherwise, the property is ignored.
            ' With DataViews and custom objects, we have to do this ourselfs.
            ' The DailyTestSummaryData class uses this configuration.

            ' We wrote a hack to replace what was 'stripped' out. See above.

            ' We don't need this value since we already have the ID

        End Set
    End Property

    ''' <summary>
    ''' DataType "date" writes only the day, with no time of day; the test's time is carried by the
    ''' separate Hour and Minute elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text with an integer schema type. An unset hour reads as an empty string, which
    ''' DateHourMinute_ treats as hour 0.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property Hour() As String
        Get
            If Me.hourField Is Nothing Then
                Return ""
            Else
                Return Me.hourField
            End If
        End Get
        Set(ByVal value As String)
            Me.hourField = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text; an unset minute reads as an empty string, which DateHourMinute_ treats as
    ''' minute 0.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property Minute() As String
        Get
            If Me.minuteField Is Nothing Then
                Return ""
            Else
                Return Me.minuteField
            End If
        End Get
        Set(ByVal value As String)
            Me.minuteField = value
        End Set
    End Property

    ''' <summary>
    ''' Because the getter never returns Nothing, an unset ID is written as an empty element, not
    ''' left out. The same holds for every string getter here that maps Nothing to "".
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MonitoringSystemID() As String
        Get
            If Me.monitoringSystemIDField Is Nothing Then
                Return ""
            Else
                Return Me.monitoringSystemIDField
            End If
        End Get
        Set(ByVal value As String)
            Me.monitoringSystemIDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ComponentID() As String
        Get
            ' CID_ and the messages built in AreEnumValuesOK_ read this getter, so they see ""
            ' rather than Nothing when no component is set.
            If Me.componentIDField Is Nothing Then
                Return ""
            Else
                Return Me.componentIDField
            End If
        End Get
        Set(ByVal value As String)
            Me.componentIDField = value
        End Set
    End Property

    ''' <summary>
    ''' An enum element with no XmlEnum attributes shown here, so it is written by member name;
    ''' AreEnumValuesOK_ is the check for numbers that match no member.
    ''' </summary>
    Public Property TestTypeCode() As TestTypeCodeType
        Get
            Return Me.testTypeCodeField
        End Get
        Set(ByVal value As TestTypeCodeType)
            Me.testTypeCodeField = value
        End Set
    End Property

    Public Property TestResultCode() As TestResultCodeType
        Get
            Return Me.testResultCodeField
        End Get
        Set(ByVal value As TestResultCodeType)
            Me.testResultCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property SpanScaleCode() As SpanScaleCodeType
        Get
            Return Me.spanScaleCodeField
        End Get
        Set(ByVal value As SpanScaleCodeType)
            Me.spanScaleCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' With an element name on a list property, each item is written as its own
    ''' DailyCalibrationData element directly inside this record, with no wrapping list element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DailyCalibrationData")> _
    Public Property DailyCalibrationData() As List(Of DailyCalibrationData)
        Get
            Return Me.dailyCalibrationDataField
        End Get
        Set(ByVal value As List(Of DailyCalibrationData))
            Me.dailyCalibrationDataField = value
        End Set
    End Property

End Class

''' <summary>
''' The zero and upscale injections of one daily calibration, one item of
''' DailyTestSummaryData.DailyCalibrationData. Injection times are kept as date, hour and minute
''' elements, and values as text; the members ending in an underscore convert them.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class DailyCalibrationData

    ''' <summary>
    ''' Holds a two-way indicator that IsOnlineCal_ reads and writes as a Boolean.
    ''' </summary>
    Private onLineOffLineIndicatorField As IndicatorType
    Private upscaleGasCodeField As UpscaleGasCodeType
    Private zeroInjectionDateField As Date
    Private zeroInjectionHourField As String
    Private zeroInjectionMinuteField As String
    Private upscaleInjectionDateField As Date
    Private upscaleInjectionHourField As String
    Private upscaleInjectionMinuteField As String
    ''' <summary>
    ''' Measured, reference and error values are kept as text so that the XML holds what was
    ''' written; the underscore properties parse them on demand.
    ''' </summary>
    Private zeroMeasuredValueField As String
    Private upscaleMeasuredValueField As String
    Private zeroAPSIndicatorField As IndicatorType
    Private upscaleAPSIndicatorField As IndicatorType
    Private zeroCalibrationErrorField As String
    Private upscaleCalibrationErrorField As String
    Private zeroReferenceValueField As String
    Private upscaleReferenceValueField As String
    Private upscaleGasTypeCodeField As String
    Private vendorIdentifierField As String
    Private cylinderIdentifierField As String
    ''' <summary>
    ''' Kept as text; ExpirationDate_ reads and writes it in the yyyy-MM-dd layout.
    ''' </summary>
    Private expirationDateField As String
    Private injectionProtocolCodeField As InjectionProtocolCodeType

    ''' <summary>
    ''' Follows the same pattern as DailyTestSummaryData.AreEnumValuesOK_, but checks five codes and
    ''' its messages carry only the class name and errorDesc, with no timestamp or ID. Every
    ''' undefined value raises its own message, and the result is False if any one failed.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim rc As Boolean = True

        ' OnLineOffLineIndicator and both APS indicators share IndicatorType, so the same set of
        ' members is allowed for all three.
        If Not System.Enum.IsDefined(GetType(IndicatorType), OnLineOffLineIndicator) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0043", _
                                        String.Format("OnLineOffLineIndicator has illegal value '{0}'.", OnLineOffLineIndicator), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(UpscaleGasCodeType), UpscaleGasCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0044", _
                                        String.Format("UpscaleGasCode has illegal value '{0}'.", UpscaleGasCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(IndicatorType), ZeroAPSIndicator) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0045", _
                                        String.Format("ZeroAPSIndicator has illegal value '{0}'.", ZeroAPSIndicator), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(IndicatorType), UpscaleAPSIndicator) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0046", _
                                        String.Format("UpscaleAPSIndicator has illegal value '{0}'.", UpscaleAPSIndicator), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(InjectionProtocolCodeType), InjectionProtocolCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0025", _
                                        String.Format("InjectionProtocolCode has illegal value '{0}'.", InjectionProtocolCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        Return rc

    End Function

    ''' <summary>
    ''' True when OnLineOffLineIndicator is 1 (online); setting it writes 1 or 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property IsOnlineCal_() As Boolean
        Get
            ' Any value other than value1, including a number that matches no member, reads as
            ' False.
            Return OnLineOffLineIndicator = IndicatorType.value1
        End Get
        Set(ByVal value As Boolean)
            OnLineOffLineIndicator = If(value, IndicatorType.value1, IndicatorType.value0)
        End Set
    End Property

    ''' <summary>
    ''' True when the zero injection passed by the alternative performance specification.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ZeroAPS_() As Boolean
        Get
            ' Any value other than value1 reads as False; the setter writes only value1 or value0.
            Return ZeroAPSIndicator = IndicatorType.value1
        End Get
        Set(ByVal value As Boolean)
            ZeroAPSIndicator = If(value, IndicatorType.value1, IndicatorType.value0)
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UpscaleAPS_() As Boolean
        Get
            ' Uses the same mapping as ZeroAPS_, applied to the upscale injection: value1 reads
            ' True and anything else reads False.
            Return UpscaleAPSIndicator = IndicatorType.value1
        End Get
        Set(ByVal value As Boolean)
            UpscaleAPSIndicator = If(value, IndicatorType.value1, IndicatorType.value0)
        End Set
    End Property

    ''' <summary>
    ''' Joins date, hour and minute as DailyTestSummaryData.DateHourMinute_ does; an empty hour or
    ''' minute counts as 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ZeroInjectionDateHourMinute_() As Date
        Get
            ' The date, hour and minute are joined by JoinDateHourMinute, the same routine that
            ' serves the upscale injection.
            Return JoinDateHourMinute(ZeroInjectionDate, ZeroInjectionHour, ZeroInjectionMinute)
        End Get
        Set(ByVal value As Date)
            ' Splits value back into its parts. Hour and minute are written without padding and
            ' seconds are dropped, so 14:03:45 is stored as "14" and "3".
            ZeroInjectionDate = value.Date
            ZeroInjectionHour = CStr(value.Hour)
            ZeroInjectionMinute = CStr(value.Minute)
        End Set
    End Property

    ''' <summary>
    ''' Same as ZeroInjectionDateHourMinute_, using the upscale injection's date, hour and minute.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UpscaleInjectionDateHourMinute_() As Date
        Get
            Return JoinDateHourMinute(UpscaleInjectionDate, UpscaleInjectionHour, UpscaleInjectionMinute)
        End Get
        Set(ByVal value As Date)
            ' The time of day is removed from value before it is stored, because that element is
            ' written as a date only.
            UpscaleInjectionDate = value.Date
            UpscaleInjectionHour = CStr(value.Hour)
            UpscaleInjectionMinute = CStr(value.Minute)
        End Set
    End Property

    ''' <summary>
    ''' Adds the parsed hour and minute to dt. Text that is empty or not an integer counts as 0,
    ''' because TryParse sets its target to 0 on failure. For example, hour "8" and minute "" give
    ''' dt plus 8 hours. Negative text also parses, so hour "-1" moves the result to the last hour
    ''' of the day before.
    ''' </summary>
    Private Shared Function JoinDateHourMinute(ByVal dt As Date, ByVal hour As String, ByVal minute As String) As Date
        Dim Hr As Integer = 0
        Dim Min As Integer = 0
        Integer.TryParse(hour, Hr)
        Integer.TryParse(minute, Min)
        Return dt.AddHours(Hr).AddMinutes(Min)
    End Function

    ''' <summary>
    ''' Empty or non-numeric text gives Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property ZeroMeasuredValue_() As Nullable(Of Decimal)
        Get
            ' Zero and upscale measured and reference values all go through ToDecimal, so they
            ' share the same parsing rules.
            Return ToDecimal(ZeroMeasuredValue)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property UpscaleMeasuredValue_() As Nullable(Of Decimal)
        Get
            Return ToDecimal(UpscaleMeasuredValue)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property ZeroReferenceValue_() As Nullable(Of Decimal)
        Get
            Return ToDecimal(ZeroReferenceValue)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property UpscaleReferenceValue_() As Nullable(Of Decimal)
        Get
            Return ToDecimal(UpscaleReferenceValue)
        End Get
    End Property

    ''' <summary>
    ''' IsNumeric guards the parse, so empty or non-numeric text gives Nothing instead of an
    ''' exception. Decimal.Parse then reads the text with the invariant culture and
    ''' NumberStyles.Any, which also accepts a sign, thousands separators and an exponent. For
    ''' example, "1,234.5" gives 1234.5.
    ''' </summary>
    Private Shared Function ToDecimal(ByVal text As String) As Nullable(Of Decimal)
        If IsNumeric(text) Then
            Return Decimal.Parse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The cylinder expiration date, kept in ExpirationDate as yyyy-MM-dd text.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ExpirationDate_() As Nullable(Of Date)
        Get
            Dim dt As Date
            ' Only the exact four-digit-year, two-digit-month, two-digit-day layout parses; empty
            ' text, or text with a time or another separator, reads as Nothing.
            If Date.TryParseExact(ExpirationDate, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt) Then
                Return dt
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                ' Writes back in the same layout the getter accepts, so a round trip returns the
                ' date at midnight; any time of day in value is dropped.
                ExpirationDate = value.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Else
                ' Stores Nothing, which the ExpirationDate getter then reads as an empty string.
                ExpirationDate = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The online and offline code that IsOnlineCal_ maps to a Boolean. It is one of the five
    ''' values AreEnumValuesOK_ checks.
    ''' </summary>
    Public Property OnLineOffLineIndicator() As IndicatorType
        Get
            Return Me.onLineOffLineIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.onLineOffLineIndicatorField = value
        End Set
    End Property

    Public Property UpscaleGasCode() As UpscaleGasCodeType
        Get
            Return Me.upscaleGasCodeField
        End Get
        Set(ByVal value As UpscaleGasCodeType)
            Me.upscaleGasCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a date only; the injection's time of day is kept in ZeroInjectionHour and
    ''' ZeroInjectionMinute.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property ZeroInjectionDate() As Date
        Get
            Return Me.zeroInjectionDateField
        End Get
        Set(ByVal value As Date)
            Me.zeroInjectionDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Text with an integer schema type; unset reads as an empty string, which JoinDateHourMinute
    ''' treats as 0.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property ZeroInjectionHour() As String
        Get
            Return If(Me.zeroInjectionHourField Is Nothing, "", Me.zeroInjectionHourField)
        End Get
        Set(ByVal value As String)
            Me.zeroInjectionHourField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroInjectionMinute() As String
        Get
            Return If(Me.zeroInjectionMinuteField Is Nothing, "", Me.zeroInjectionMinuteField)
        End Get
        Set(ByVal value As String)
            Me.zeroInjectionMinuteField = value
        End Set
    End Property

    ''' <summary>
    ''' Date part of the upscale injection time; UpscaleInjectionDateHourMinute_ adds the hour and
    ''' minute to it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property UpscaleInjectionDate() As Date
        Get
            Return Me.upscaleInjectionDateField
        End Get
        Set(ByVal value As Date)
            Me.upscaleInjectionDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property UpscaleInjectionHour() As String
        Get
            Return If(Me.upscaleInjectionHourField Is Nothing, "", Me.upscaleInjectionHourField)
        End Get
        Set(ByVal value As String)
            Me.upscaleInjectionHourField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleInjectionMinute() As String
        Get
            Return If(Me.upscaleInjectionMinuteField Is Nothing, "", Me.upscaleInjectionMinuteField)
        End Get
        Set(ByVal value As String)
            Me.upscaleInjectionMinuteField = value
        End Set
    End Property

    ''' <summary>
    ''' The raw text that ZeroMeasuredValue_ parses; writing a decimal into it is left to the
    ''' caller.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroMeasuredValue() As String
        Get
            Return If(Me.zeroMeasuredValueField Is Nothing, "", Me.zeroMeasuredValueField)
        End Get
        Set(ByVal value As String)
            Me.zeroMeasuredValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleMeasuredValue() As String
        Get
            Return If(Me.upscaleMeasuredValueField Is Nothing, "", Me.upscaleMeasuredValueField)
        End Get
        Set(ByVal value As String)
            Me.upscaleMeasuredValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written as a Boolean through ZeroAPS_; UpscaleAPSIndicator pairs with UpscaleAPS_
    ''' in the same way.
    ''' </summary>
    Public Property ZeroAPSIndicator() As IndicatorType
        Get
            Return Me.zeroAPSIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.zeroAPSIndicatorField = value
        End Set
    End Property

    Public Property UpscaleAPSIndicator() As IndicatorType
        Get
            Return Me.upscaleAPSIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.upscaleAPSIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' Has no typed accessor here; the calibration error stays as the text read from or written to
    ''' the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroCalibrationError() As String
        Get
            Return If(Me.zeroCalibrationErrorField Is Nothing, "", Me.zeroCalibrationErrorField)
        End Get
        Set(ByVal value As String)
            Me.zeroCalibrationErrorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleCalibrationError() As String
        Get
            Return If(Me.upscaleCalibrationErrorField Is Nothing, "", Me.upscaleCalibrationErrorField)
        End Get
        Set(ByVal value As String)
            Me.upscaleCalibrationErrorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroReferenceValue() As String
        Get
            Return If(Me.zeroReferenceValueField Is Nothing, "", Me.zeroReferenceValueField)
        End Get
        Set(ByVal value As String)
            Me.zeroReferenceValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleReferenceValue() As String
        Get
            Return If(Me.upscaleReferenceValueField Is Nothing, "", Me.upscaleReferenceValueField)
        End Get
        Set(ByVal value As String)
            Me.upscaleReferenceValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Held as free text, unlike the enum-typed UpscaleGasCode, so AreEnumValuesOK_ does not check
    ''' it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleGasTypeCode() As String
        Get
            Return If(Me.upscaleGasTypeCodeField Is Nothing, "", Me.upscaleGasTypeCodeField)
        End Get
        Set(ByVal value As String)
            Me.upscaleGasTypeCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property VendorIdentifier() As String
        Get
            Return If(Me.vendorIdentifierField Is Nothing, "", Me.vendorIdentifierField)
        End Get
        Set(ByVal value As String)
            Me.vendorIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CylinderIdentifier() As String
        Get
            Return If(Me.cylinderIdentifierField Is Nothing, "", Me.cylinderIdentifierField)
        End Get
        Set(ByVal value As String)
            Me.cylinderIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' Text form of the expiration date that ExpirationDate_ parses; unset reads as an empty
    ''' string, and ExpirationDate_ turns that into Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ExpirationDate() As String
        Get
            Return If(Me.expirationDateField Is Nothing, "", Me.expirationDateField)
        End Get
        Set(ByVal value As String)
            Me.expirationDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Checked by AreEnumValuesOK_ together with the indicator and gas codes.
    ''' </summary>
    Public Property InjectionProtocolCode() As InjectionProtocolCodeType
        Get
            Return Me.injectionProtocolCodeField
        End Get
        Set(ByVal value As InjectionProtocolCodeType)
            Me.injectionProtocolCodeField = value
        End Set
    End Property

End Class

''' <summary>
''' One derived hourly value: a parameter code, unadjusted and adjusted values, a percent available
''' figure held as text, and several enum codes. Typed accessors parse the numbers, and
''' AreEnumValuesOK_ checks the codes.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class DerivedHourlyValueData

    ''' <summary>
    ''' Four of the fields below are enum-typed, and these four are the ones AreEnumValuesOK_
    ''' checks.
    ''' </summary>
    Private parameterCodeField As DerivedHourlyParameterCodeType
    Private unadjustedHourlyValueField As String
    Private adjustedHourlyValueField As String
    Private mODCCodeField As MODCCodeType
    Private monitoringSystemIDField As String
    Private formulaIdentifierField As String
    Private percentAvailableField As String
    Private operatingConditionCodeField As OperatingConditionCodeType
    Private segmentNumberField As String
    Private fuelCodeField As DerivedHourlyFuelCodeType

    ''' <summary>
    ''' This record has no list fields, so there is nothing to create here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Checks FuelCode, MODCCode, OperatingConditionCode and ParameterCode with Enum.IsDefined.
    ''' Each failure raises its own message carrying the class name and errorDesc, and the method
    ''' goes on to the next check; the result is True only when all four are defined.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim rc As Boolean = True

        ' These items in the XML are of type String since the Emissions schema must support
        ' legacy data from Version 8 of CEM-DATA which allowed more values than are defined in
        ' the schemas below.

        If Not System.Enum.IsDefined(GetType(DerivedHourlyFuelCodeType), FuelCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0033", _
                                        String.Format("FuelCode has illegal value '{0}'.", FuelCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(MODCCodeType), MODCCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0034", _
                                        String.Format("MODCCode has illegal value '{0}'.", MODCCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(OperatingConditionCodeType), OperatingConditionCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0035", _
                                        String.Format("OperatingConditionCode has illegal value '{0}'.", OperatingConditionCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If

        If Not System.Enum.IsDefined(GetType(DerivedHourlyParameterCodeType), ParameterCode) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0036", _
                                        String.Format("ParameterCode has illegal value '{0}'.", ParameterCode), _
                                        Me.GetType().Name, errorDesc)
            rc = False
        End If


        Return rc

    End Function

    ''' <summary>
    ''' Setting Nothing stores Nothing, which the text getter reads as "", so a later write gives an
    ''' empty UnadjustedHourlyValue element rather than dropping it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnadjustedHourlyValue_() As Nullable(Of Decimal)
        Get
            ' IsNumeric is checked first so that an empty or non-numeric value gives Nothing
            ' instead of the parse throwing. The text is parsed with the invariant culture, so it
            ' reads the same on machines with other decimal separators.
            If IsNumeric(UnadjustedHourlyValue) Then
                Return Decimal.Parse(UnadjustedHourlyValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' ToString also uses the invariant culture, and Decimal keeps its scale, so 12.50
                ' is written as "12.50" and not "12.5".
                UnadjustedHourlyValue = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                UnadjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as UnadjustedHourlyValue_: IsNumeric guards the invariant-culture
    ''' parse, and the setter keeps the decimal's scale, so 7.0 is stored as "7.0".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AdjustedHourlyValue_() As Nullable(Of Decimal)
        Get
            If IsNumeric(AdjustedHourlyValue) Then
                Return Decimal.Parse(AdjustedHourlyValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                AdjustedHourlyValue = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                AdjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes percent available with the same parse and format rules as the hourly
    ''' values; non-numeric text, such as an empty string, gives Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property PercentAvailable_() As Nullable(Of Decimal)
        Get
            If IsNumeric(PercentAvailable) Then
                Return Decimal.Parse(PercentAvailable, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                PercentAvailable = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                PercentAvailable = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' A second name for FormulaIdentifier. It is XmlIgnore, so the identifier is written only
    ''' once.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FormulaID_() As String
        Get
            Return FormulaIdentifier
        End Get
        Set(ByVal value As String)
            FormulaIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Has no element attribute, so it is written under the property's own name; it is the last of
    ''' the four codes AreEnumValuesOK_ checks.
    ''' </summary>
    Public Property ParameterCode() As DerivedHourlyParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As DerivedHourlyParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' The text behind UnadjustedHourlyValue_; unset reads as "", which that property turns into
    ''' Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UnadjustedHourlyValue() As String
        Get
            If Me.unadjustedHourlyValueField Is Nothing Then
                Return ""
            Else
                Return Me.unadjustedHourlyValueField
            End If
        End Get
        Set(ByVal value As String)
            Me.unadjustedHourlyValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AdjustedHourlyValue() As String
        Get
            If Me.adjustedHourlyValueField Is Nothing Then
                Return ""
            Else
                Return Me.adjustedHourlyValueField
            End If
        End Get
        Set(ByVal value As String)
            Me.adjustedHourlyValueField = value
        End Set
    End Property

    ''' <summary>
    ''' One of the four enum-typed codes tested by AreEnumValuesOK_.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MODCCode() As MODCCodeType
        Get
            Return Me.mODCCodeField
        End Get
        Set(ByVal value As MODCCodeType)
            Me.mODCCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MonitoringSystemID() As String
        Get
            If Me.monitoringSystemIDField Is Nothing Then
                Return ""
            Else
                Return Me.monitoringSystemIDField
            End If
        End Get
        Set(ByVal value As String)
            Me.monitoringSystemIDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property FormulaIdentifier() As String
        Get
            If Me.formulaIdentifierField Is Nothing Then
                Return ""
            Else
                Return Me.formulaIdentifierField
            End If
        End Get
        Set(ByVal value As String)
            Me.formulaIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' The text behind PercentAvailable_, kept as written so that a value which does not parse
    ''' still survives a read and a write.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property PercentAvailable() As String
        Get
            If Me.percentAvailableField Is Nothing Then
                Return ""
            Else
                Return Me.percentAvailableField
            End If
        End Get
        Set(ByVal value As String)
            Me.percentAvailableField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OperatingConditionCode() As OperatingConditionCodeType
        Get
            Return Me.operatingConditionCodeField
        End Get
        Set(ByVal value As OperatingConditionCodeType)
            Me.operatingConditionCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text with no typed accessor; unset reads as an empty string.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property SegmentNumber() As String
        Get
            If Me.segmentNumberField Is Nothing Then
                Return ""
            Else
                Return Me.segmentNumberField
            End If
        End Get
        Set(ByVal value As String)
            Me.segmentNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' Enum-typed, and checked by AreEnumValuesOK_ before the other three codes.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property FuelCode() As DerivedHourlyFuelCodeType
        Get
            Return Me.fuelCodeField
        End Get
        Set(ByVal value As DerivedHourlyFuelCodeType)
            Me.fuelCodeField = value
        End Set
    End Property

End Class

''' <summary>
''' The document root. It holds the facility code, the reporting year and quarter, a comment, the
''' schema version text and ten record lists. Version_ maps the version text to a number, and
''' FirstDateInQuarter_ turns the year and quarter into a date.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class Emissions

    ''' <summary>
    ''' Unlike most string fields here, this one is returned by its getter without mapping Nothing
    ''' to "".
    ''' </summary>
    Private oRISCodeField As String
    Private yearField As String
    Private quarterField As QuarterType
    Private submissionCommentField As String
    Private versionField As String
    Private dailyEmissionDataField As List(Of DailyEmissionData)
    Private dailyBackstopDataField As List(Of DailyBackstopData)
    Private weeklyTestSummaryDataField As List(Of WeeklyTestSummaryData)
    Private summaryValueDataField As List(Of SummaryValueData)
    Private dailyTestSummaryDataField As List(Of DailyTestSummaryData)
    Private hourlyOperatingDataField As List(Of HourlyOperatingData)
    Private longTermFuelFlowDataField As List(Of LongTermFuelFlowData)
    Private sorbentTrapDataField As List(Of SorbentTrapData)
    Private nSPS4TSummaryDataField As List(Of NSPS4TSummaryData)
    Private lantarelNSPS4TMonthlyDataField As List(Of LantarelNSPS4TMonthlyData)

    ''' <summary>
    ''' Written as the XML Schema instance noNamespaceSchemaLocation attribute on the root element.
    ''' The field starts with a default value, so every new report carries the attribute; a value
    ''' read from a file replaces it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="noNamespaceSchemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
    Public noNamespaceSchemaLocation As String = "C:\Program Files\ECMPS\XML\Emissions.xsd"

    ''' <summary>
    ''' Creates all ten lists, so callers can add records to any of them without first checking for
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.dailyEmissionDataField = New List(Of DailyEmissionData)
        Me.dailyBackstopDataField = New List(Of DailyBackstopData)
        Me.weeklyTestSummaryDataField = New List(Of WeeklyTestSummaryData)
        Me.summaryValueDataField = New List(Of SummaryValueData)
        Me.dailyTestSummaryDataField = New List(Of DailyTestSummaryData)
        Me.hourlyOperatingDataField = New List(Of HourlyOperatingData)
        Me.longTermFuelFlowDataField = New List(Of LongTermFuelFlowData)
        Me.sorbentTrapDataField = New List(Of SorbentTrapData)
        Me.nSPS4TSummaryDataField = New List(Of NSPS4TSummaryData)
        Me.lantarelNSPS4TMonthlyDataField = New List(Of LantarelNSPS4TMonthlyData)
    End Sub

    ''' <summary>
    ''' The getter returns the stored value as it is, so an unset code stays Nothing and, unlike the
    ''' fields that map Nothing to "", is left out of the output.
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
    ''' Text that FirstDateInQuarter_ parses as an integer year; an unset year reads as "", which
    ''' that method treats as a failed parse.
    ''' </summary>
    Public Property Year() As String
        Get
            If Me.yearField Is Nothing Then
                Return ""
            Else
                Return Me.yearField
            End If
        End Get
        Set(ByVal value As String)
            Me.yearField = value
        End Set
    End Property

    ''' <summary>
    ''' Combined with Year by FirstDateInQuarter_ to get the first day of the reporting quarter.
    ''' </summary>
    Public Property Quarter() As QuarterType
        Get
            Return Me.quarterField
        End Get
        Set(ByVal value As QuarterType)
            Me.quarterField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property SubmissionComment() As String
        Get
            If Me.submissionCommentField Is Nothing Then
                Return ""
            Else
                Return Me.submissionCommentField
            End If
        End Get
        Set(ByVal value As String)
            Me.submissionCommentField = value
        End Set
    End Property

    ''' <summary>
    ''' Version text read and written through Version_; only the exact strings listed there map to a
    ''' known version.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property Version() As String
        Get
            If Me.versionField Is Nothing Then
                Return ""
            Else
                Return Me.versionField
            End If
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    ''' <summary>
    ''' Each list property writes its items as repeated elements named after the item type, directly
    ''' under the root with no wrapper; the nine lists that follow work the same way.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DailyEmissionData")> _
    Public Property DailyEmissionData() As List(Of DailyEmissionData)
        Get
            Return Me.dailyEmissionDataField
        End Get
        Set(ByVal value As List(Of DailyEmissionData))
            Me.dailyEmissionDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("DailyBackstopData")> _
    Public Property DailyBackstopData() As List(Of DailyBackstopData)
        Get
            Return Me.dailyBackstopDataField
        End Get
        Set(ByVal value As List(Of DailyBackstopData))
            Me.dailyBackstopDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("WeeklyTestSummaryData")> _
    Public Property WeeklyTestSummaryData() As List(Of WeeklyTestSummaryData)
        Get
            Return Me.weeklyTestSummaryDataField
        End Get
        Set(ByVal value As List(Of WeeklyTestSummaryData))
            Me.weeklyTestSummaryDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("SummaryValueData")> _
    Public Property SummaryValueData() As List(Of SummaryValueData)
        Get
            Return Me.summaryValueDataField
        End Get
        Set(ByVal value As List(Of SummaryValueData))
            Me.summaryValueDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("DailyTestSummaryData")> _
    Public Property DailyTestSummaryData() As List(Of DailyTestSummaryData)
        Get
            Return Me.dailyTestSummaryDataField
        End Get
        Set(ByVal value As List(Of DailyTestSummaryData))
            Me.dailyTestSummaryDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("HourlyOperatingData")> _
    Public Property HourlyOperatingData() As List(Of HourlyOperatingData)
        Get
            Return Me.hourlyOperatingDataField
        End Get
        Set(ByVal value As List(Of HourlyOperatingData))
            Me.hourlyOperatingDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("LongTermFuelFlowData")> _
    Public Property LongTermFuelFlowData() As List(Of LongTermFuelFlowData)
        Get
            Return Me.longTermFuelFlowDataField
        End Get
        Set(ByVal value As List(Of LongTermFuelFlowData))
            Me.longTermFuelFlowDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("SorbentTrapData")> _
    Public Property SorbentTrapData() As List(Of SorbentTrapData)
        Get
            Return Me.sorbentTrapDataField
        End Get
        Set(ByVal value As List(Of SorbentTrapData))
            Me.sorbentTrapDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("NSPS4TSummaryData")> _
    Public Property NSPS4TSummaryData() As List(Of NSPS4TSummaryData)
        Get
            Return Me.nSPS4TSummaryDataField
        End Get
        Set(ByVal value As List(Of NSPS4TSummaryData))
            Me.nSPS4TSummaryDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("LantarelNSPS4TMonthlyData")> _
    Public Property LantarelNSPS4TMonthlyData() As List(Of LantarelNSPS4TMonthlyData)
        Get
            Return Me.lantarelNSPS4TMonthlyDataField
        End Get
        Set(ByVal value As List(Of LantarelNSPS4TMonthlyData))
            Me.lantarelNSPS4TMonthlyDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Each main member's value is the version number with the dot removed, so "1.3" maps to 13.
    ''' Unknown is 0, and it is also what Version_ returns for any text it does not recognize.
    ''' </summary>
    Public Enum EmissionsSchemaVersionType_ As Integer
        Unknown = 0
        V10 = 10
        V11 = 11
        V12 = 12
        V13 = 13
        V14 = 14
        V15 = 15
        V16 = 16
        V17 = 17
        V18 = 18

        ' Caller spellings of the members above.
        Item10 = V10
        Item11 = V11
        Item12 = V12
        Item13 = V13
        Item14 = V14
        Item15 = V15
        Item16 = V16
        Item17 = V17
        Item18 = V18
        ''' <summary>
        ''' Shares V18's value, so the Version_ setter writes "1.8" for it, exactly as it does for
        ''' V18 and Item18.
        ''' </summary>
        version_3_0 = V18
    End Enum

    ''' <summary>
    ''' Maps the Version text to the enum by exact match of "1.0" to "1.8". Any other text, such as
    ''' "1.80", " 1.8" or "1.9", reads as Unknown. The setter writes the matching text, and any
    ''' value it does not list writes "", which then reads back as Unknown.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Version_() As EmissionsSchemaVersionType_
        Get
            Dim retVal As EmissionsSchemaVersionType_

            ' The Version getter maps Nothing to "", so this test treats an unset version and an
            ' empty one in the same way.
            If String.IsNullOrEmpty(Version) Then
                retVal = EmissionsSchemaVersionType_.Unknown
            Else
                Select Case Version
                    Case "1.0"
                        retVal = EmissionsSchemaVersionType_.V10
                    Case "1.1"
                        retVal = EmissionsSchemaVersionType_.V11
                    Case "1.2"
                        retVal = EmissionsSchemaVersionType_.V12
                    Case "1.3"
                        retVal = EmissionsSchemaVersionType_.V13
                    Case "1.4"
                        retVal = EmissionsSchemaVersionType_.V14
                    Case "1.5"
                        retVal = EmissionsSchemaVersionType_.V15
                    Case "1.6"
                        retVal = EmissionsSchemaVersionType_.V16
                    Case "1.7"
                        retVal = EmissionsSchemaVersionType_.V17
                    Case "1.8"
                        retVal = EmissionsSchemaVersionType_.V18
                    Case Else
                        retVal = EmissionsSchemaVersionType_.Unknown
                End Select
            End If

            Return retVal
        End Get
        Set(ByVal value As EmissionsSchemaVersionType_)
            ' Select Case compares enum values, so an alias such as Item12 takes the same branch
            ' as V12 and writes "1.2".
            Select Case value
                Case EmissionsSchemaVersionType_.V10
                    Version = "1.0"
                Case EmissionsSchemaVersionType_.V11
                    Version = "1.1"
                Case EmissionsSchemaVersionType_.V12
                    Version = "1.2"
                Case EmissionsSchemaVersionType_.V13
                    Version = "1.3"
                Case EmissionsSchemaVersionType_.V14
                    Version = "1.4"
                Case EmissionsSchemaVersionType_.V15
                    Version = "1.5"
                Case EmissionsSchemaVersionType_.V16
                    Version = "1.6"
                Case EmissionsSchemaVersionType_.V17
                    Version = "1.7"
                Case EmissionsSchemaVersionType_.V18
                    Version = "1.8"
                Case Else
                    ' Writing "" means Unknown, or any number that is not listed, reads back from
                    ' the getter as Unknown.
                    Version = ""
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gives the first day of the report's quarter from Year and Quarter; for example, Q3 gives the
    ''' first of July of that year. Year text that is not an integer gives Date.MinValue. A parsed
    ''' year outside 1 to 9999 makes the Date constructor throw an ArgumentOutOfRangeException.
    ''' </summary>
    Public Function FirstDateInQuarter_() As Date
        Dim yearValue As Integer = 0

        If Not Integer.TryParse(Me.Year, yearValue) Then
            Return Date.MinValue
        End If

        ' Each quarter starts three months after the previous one, so Q1 to Q4 map to months 1, 4,
        ' 7 and 10.
        Select Case Me.Quarter
            Case QuarterType.Q1
                Return New Date(yearValue, 1, 1)
            Case QuarterType.Q2
                Return New Date(yearValue, 4, 1)
            Case QuarterType.Q3
                Return New Date(yearValue, 7, 1)
            Case QuarterType.Q4
                Return New Date(yearValue, 10, 1)
        End Select

        ' Reached only when Quarter matches none of the four cases. Nothing as a Date is
        ' Date.MinValue, so callers see the same result as for a year that does not parse.
        Return Nothing

    End Function

End Class
