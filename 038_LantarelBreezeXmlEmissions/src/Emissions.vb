Imports Lantarel.Common.General
Imports Lantarel.Breeze.General

''' <summary>
''' One daily test record for a unit or a stack and pipe. The date, hour and minute are kept as
''' separate XML elements and are combined through DateHourMinute_.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class DailyTestSummaryData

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
    Private dailyCalibrationDataField As List(Of DailyCalibrationData)

    Public Sub New()
        MyBase.New()
        ' The DailyCalibrationData_ setter reads Count on this list and relies on it having been
        ' created here.
        Me.dailyCalibrationDataField = New List(Of DailyCalibrationData)
    End Sub

    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        ' rc starts True and each failed check only clears it, so every bad code raises its own
        ' message before the combined result is returned.
        Dim rc As Boolean = True

        ' These items in the XML are of type String since the Emissions schema must support
        ' legacy data from Version 8 of CEM-DATA which allowed more values than are defined in
        ' the schemas below.

        ' ItemElementName 

        If Not System.Enum.IsDefined(GetType(USPIDChoiceType), USPIDElementName) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0029", _
                                        String.Format("ItemElementName has illegal value '{0}'.", USPIDElementName), _
                                        Me.GetType().Name, "TStamp=" & DateHourMinute_, "CID=" & CID_(), errorDesc)
            rc = False
        End If

        ' Enum.IsDefined is False for any number with no named member, such as one cast from an
        ' integer, so such values are reported here instead of being written out.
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
    ''' ComponentID never returns Nothing, so the "CID=" context text is always built from a string.
    ''' </summary>
    Public Function CID_() As String
        Return ComponentID
    End Function

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DateHourMinute_() As Date
        Get

            ' Hour and Minute are added as offsets to the stored date, so values past their usual
            ' range roll forward: Hour "14" and Minute "30" give 14:30 on that date, while Hour
            ' "24" and Minute "30" give 00:30 of the next day.
            Dim dt As Date = Me.[Date]
            Dim Hr As Integer = 0
            Dim Min As Integer = 0
            ' Integer.TryParse sets its output to 0 when it fails, so an empty or non-numeric Hour
            ' or Minute counts as 0 and the timestamp falls back to midnight or to the top of the
            ' hour.
            Integer.TryParse(Hour, Hr)
            Integer.TryParse(Minute, Min)

            Return dt.AddHours(Hr).AddMinutes(Min)

        End Get
        Set(ByVal value As Date)
            ' Only the date part goes into Date, and hour and minute are stored as unpadded text
            ' with seconds dropped, so 14:05:59 is written back as Hour "14" and Minute "5".
            Me.[Date] = value.Date
            Hour = CStr(value.Hour)
            Minute = CStr(value.Minute)
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnitStackPipeID_() As String
        Get
            Return USPID
        End Get
        Set(ByVal value As String)
            USPID = value
        End Set
    End Property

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
    ''' Treats the list as holding at most one entry. It returns Nothing for a missing or empty
    ''' list.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DailyCalibrationData_() As DailyCalibrationData
        Get
            If (Me.DailyCalibrationData Is Nothing) OrElse (DailyCalibrationData.Count = 0) Then
                Return Nothing
            Else
                ' More than one entry is reported, not rejected; if raising the message lets
                ' execution go on, the first entry is returned and the rest are left untouched.
                If DailyCalibrationData.Count <> 1 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BXEM-0003", _
                                                "DailyTestSummaryData has multiple DailyCalibrationData entries.", _
                                                "Count=" & CStr(DailyCalibrationData.Count))
                End If
                Return DailyCalibrationData(0)
            End If
        End Get
        Set(ByVal value As DailyCalibrationData)
            ' The list must not be Nothing here, since Count is read straight away. The
            ' constructor creates it, but the public DailyCalibrationData setter can replace it.
            ' Assigning Nothing stores a Nothing entry rather than clearing the list, so Count
            ' stays at 1.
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
            ' The element name is always worked out from the ID text, never stored, so an ID read
            ' from a UnitID element is written back under StackPipeID whenever IsStackOrPipeID
            ' accepts it.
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

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property Hour() As String
        Get
            ' The getter never returns Nothing, so callers can use the value without a null check
            ' even while the field itself is still Nothing.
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
''' One derived hourly value. The numeric values are kept as text for XML, and the members ending in
''' an underscore expose them as nullable decimals.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class DerivedHourlyValueData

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

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' These messages carry no timestamp or component, only the type name and errorDesc, so callers
    ''' that need context should pass it in errorDesc.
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

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnadjustedHourlyValue_() As Nullable(Of Decimal)
        Get
            ' IsNumeric is checked first so that an empty or non-numeric value gives Nothing
            ' instead of CDec throwing. CDec and IsNumeric follow the current culture, so the same
            ' text can parse differently on machines with other decimal separators.
            If IsNumeric(UnadjustedHourlyValue) Then
                Return CDec(UnadjustedHourlyValue)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' CStr also uses the current culture, and Decimal keeps its scale, so 12.50 is
                ' written as "12.50" and not "12.5".
                UnadjustedHourlyValue = CStr(value.Value)
            Else
                ' The field goes back to Nothing, which the string property then reports as "", so
                ' the getter above returns Nothing again.
                UnadjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AdjustedHourlyValue_() As Nullable(Of Decimal)
        Get
            If IsNumeric(AdjustedHourlyValue) Then
                Return CDec(AdjustedHourlyValue)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                AdjustedHourlyValue = CStr(value.Value)
            Else
                AdjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property PercentAvailable_() As Nullable(Of Decimal)
        Get
            If IsNumeric(PercentAvailable) Then
                Return CDec(PercentAvailable)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                PercentAvailable = CStr(value.Value)
            Else
                PercentAvailable = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FormulaID_() As String
        Get
            Return FormulaIdentifier
        End Get
        Set(ByVal value As String)
            FormulaIdentifier = value
        End Set
    End Property

    Public Property ParameterCode() As DerivedHourlyParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As DerivedHourlyParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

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
''' Root of the quarterly report. The schema version text is mapped to and from numbers through
''' Version_, and the quarter's start date comes from FirstDateInQuarter_.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class Emissions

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
    ''' As a public field with this attribute, the serializer writes it as
    ''' xsi:noNamespaceSchemaLocation on every serialized root. On reading, the document's value
    ''' replaces this default, and the default stays only when the attribute is absent.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="noNamespaceSchemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
    Public noNamespaceSchemaLocation As String = "C:\Program Files\ECMPS\XML\Emissions.xsd"

    ''' <summary>
    ''' Every list is created here so that callers can add items without a null check, and a
    ''' document with no elements of a kind leaves that list empty instead of Nothing.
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

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property ORISCode() As String
        Get
            ' Unlike the other string properties, this getter passes Nothing through, so callers
            ' must check it before using the value.
            Return Me.oRISCodeField
        End Get
        Set(ByVal value As String)
            Me.oRISCodeField = value
        End Set
    End Property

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
    ''' Each member's number is the schema version with its dot removed, so "1.4" maps to 14. A new
    ''' version needs a member here and a case in both the getter and the setter of Version_.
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
    End Enum

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Version_() As EmissionsSchemaVersionType_
        Get
            Dim retVal As EmissionsSchemaVersionType_

            ' Matching is on the exact text, so " 1.4", "1.40" or "01.4" all give Unknown.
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
            ' Unknown, and any number with no case below, clears Version to "", which the getter
            ' maps back to Unknown, so that round trip holds.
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
                    Version = ""
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the first day of the report quarter, for example the first of July of the parsed
    ''' year for Q3.
    ''' </summary>
    Public Function FirstDateInQuarter_() As Date
        Dim yearValue As Integer = 0

        ' A year that parses but lies outside 1 to 9999 passes this check, and the Date
        ' constructor below then throws ArgumentOutOfRangeException.
        If Not Integer.TryParse(Me.Year, yearValue) Then
            Return Date.MinValue
        End If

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

        ' Nothing for a Date is its default value, which equals Date.MinValue, so an unmatched
        ' quarter and an unparsable year both give the same result.
        Return Nothing

    End Function

End Class
