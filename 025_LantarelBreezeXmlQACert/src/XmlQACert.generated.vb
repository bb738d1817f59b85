' Carries quality-assurance certification values between XML documents and code through
' XmlSerializer, with one class per record kind: calibration injections, cycle time summaries with
' their injection rows, fuel flowmeter accuracy, Hg summaries with their injection rows,
' online/offline calibration, and RATA data. Almost every value is held as text exactly as it
' appears in the XML, so nothing is parsed or range-checked when a document is read. Parent
' classes own a List of child rows that their constructor creates, and XmlSerializer fills that
' list with one item per repeated child element. RATAData alone adds XmlIgnore'd Decimal views
' whose setters check ranges, report through RaiseMessage and then throw, plus an enum check that
' descends into its RATASummaryData rows.
Imports Lantarel.Common.General
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert

''' <summary>
''' Every class here carries the same attribute set. AnonymousType keeps XmlSerializer from naming
''' the type in a schema, and the XmlRoot with an empty namespace lets any instance be serialized as
''' a document root with no namespace. This class holds one zero and one upscale injection side by
''' side, with dates, times and values as plain strings, so "07" or "1.50" round-trips with its
''' formatting and nothing checks that it is numeric.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class CalibrationInjectionData
    
    ''' <summary>
    ''' Enum fields are value types and cannot be Nothing, so XmlSerializer writes them on every
    ''' serialization; an instance that was never assigned holds the enum's zero value.
    ''' </summary>
    Private onLineOffLineIndicatorField As IndicatorType
    
    Private upscaleGasLevelCodeField As UpscaleGasCodeType
    
    ''' <summary>
    ''' Date, hour and minute are kept as three separate strings rather than one Date, so no
    ''' time-zone or format conversion happens on the way in or out, and combining them is left to
    ''' the caller.
    ''' </summary>
    Private zeroInjectionDateField As String
    
    Private zeroInjectionHourField As String
    
    Private zeroInjectionMinuteField As String
    
    Private upscaleInjectionDateField As String
    
    Private upscaleInjectionHourField As String
    
    Private upscaleInjectionMinuteField As String
    
    Private zeroMeasuredValueField As String
    
    Private upscaleMeasuredValueField As String
    
    ''' <summary>
    ''' The zero and upscale injections each have their own APS indicator; both are enums and
    ''' therefore present in every output.
    ''' </summary>
    Private zeroAPSIndicatorField As IndicatorType
    
    Private upscaleAPSIndicatorField As IndicatorType
    
    Private zeroCalibrationErrorField As String
    
    Private upscaleCalibrationErrorField As String
    
    Private zeroReferenceValueField As String
    
    Private upscaleReferenceValueField As String
    
    ''' <summary>
    ''' IsNullable:=False on a string property means a Nothing value omits the element entirely on
    ''' output, while an empty string writes an empty element; every string property below marked
    ''' this way behaves the same.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnLineOffLineIndicator() As IndicatorType
        Get
            Return Me.onLineOffLineIndicatorField
        End Get
        Set
            Me.onLineOffLineIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleGasLevelCode() As UpscaleGasCodeType
        Get
            Return Me.upscaleGasLevelCodeField
        End Get
        Set
            Me.upscaleGasLevelCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroInjectionDate() As String
        Get
            Return Me.zeroInjectionDateField
        End Get
        Set
            Me.zeroInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroInjectionHour() As String
        Get
            Return Me.zeroInjectionHourField
        End Get
        Set
            Me.zeroInjectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroInjectionMinute() As String
        Get
            Return Me.zeroInjectionMinuteField
        End Get
        Set
            Me.zeroInjectionMinuteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleInjectionDate() As String
        Get
            Return Me.upscaleInjectionDateField
        End Get
        Set
            Me.upscaleInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleInjectionHour() As String
        Get
            Return Me.upscaleInjectionHourField
        End Get
        Set
            Me.upscaleInjectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleInjectionMinute() As String
        Get
            Return Me.upscaleInjectionMinuteField
        End Get
        Set
            Me.upscaleInjectionMinuteField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Measured and reference values are stored as text, and unlike RATAData this class offers no
    ''' Decimal view, so any parsing is up to the caller.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroMeasuredValue() As String
        Get
            Return Me.zeroMeasuredValueField
        End Get
        Set
            Me.zeroMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleMeasuredValue() As String
        Get
            Return Me.upscaleMeasuredValueField
        End Get
        Set
            Me.upscaleMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroAPSIndicator() As IndicatorType
        Get
            Return Me.zeroAPSIndicatorField
        End Get
        Set
            Me.zeroAPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleAPSIndicator() As IndicatorType
        Get
            Return Me.upscaleAPSIndicatorField
        End Get
        Set
            Me.upscaleAPSIndicatorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Calibration errors are stored as supplied and are not computed from the measured and
    ''' reference values held beside them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroCalibrationError() As String
        Get
            Return Me.zeroCalibrationErrorField
        End Get
        Set
            Me.zeroCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleCalibrationError() As String
        Get
            Return Me.upscaleCalibrationErrorField
        End Get
        Set
            Me.upscaleCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ZeroReferenceValue() As String
        Get
            Return Me.zeroReferenceValueField
        End Get
        Set
            Me.zeroReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleReferenceValue() As String
        Get
            Return Me.upscaleReferenceValueField
        End Get
        Set
            Me.upscaleReferenceValueField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Groups a total time string with any number of per-injection rows. In the XML, one TotalTime
''' element is followed by zero or more CycleTimeInjectionData siblings, with no wrapper element
''' around them.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class CycleTimeSummaryData
    
    ''' <summary>
    ''' Total time is text, and nothing here sums the rows' InjectionCycleTime values into it, so
    ''' the two can differ.
    ''' </summary>
    Private totalTimeField As String
    
    Private cycleTimeInjectionDataField As System.Collections.Generic.List(Of CycleTimeInjectionData)
    
    ''' <summary>
    ''' Creating the list up front lets deserialization append rows to it and lets callers Add
    ''' without a null check. A document with no rows leaves it empty rather than Nothing, unless
    ''' Nothing is later assigned through the setter.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.cycleTimeInjectionDataField = New System.Collections.Generic.List(Of CycleTimeInjectionData)
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property TotalTime() As String
        Get
            Return Me.totalTimeField
        End Get
        Set
            Me.totalTimeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The element name on a List makes XmlSerializer write each item as its own
    ''' CycleTimeInjectionData element directly under this one; if the list is Nothing, no rows
    ''' appear in the output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CycleTimeInjectionData")> _
    Public Property CycleTimeInjectionData() As System.Collections.Generic.List(Of CycleTimeInjectionData)
        Get
            Return Me.cycleTimeInjectionDataField
        End Get
        Set
            Me.cycleTimeInjectionDataField = value
        End Set
    End Property
    
End Class

''' <summary>
''' One timed injection: begin and end date, hour and minute, the cycle time between them, and the
''' monitor values at each end. Unlike the string dates of CalibrationInjectionData, its dates and
''' cycle time are typed and nullable, so a missing value is Nothing rather than an empty string.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class CycleTimeInjectionData
    
    ''' <summary>
    ''' This enum type differs from the UpscaleGasCodeType and GasLevelCodeType used by the other
    ''' classes, so codes are not interchangeable between them without conversion.
    ''' </summary>
    Private gasLevelCodeField As CalibrationInjectionGasLevelCodeType
    
    Private calibrationGasValueField As String
    
    ''' <summary>
    ''' This is a nullable value, and with IsNullable:=True on the property, Nothing is written as
    ''' an element carrying xsi:nil="true" rather than being dropped.
    ''' </summary>
    Private beginDateField As System.Nullable(Of Date)
    
    Private beginHourField As String
    
    Private beginMinuteField As String
    
    Private endDateField As System.Nullable(Of Date)
    
    Private endHourField As String
    
    Private endMinuteField As String
    
    ''' <summary>
    ''' The cycle time is stored as given; nothing here derives it from the begin and end times, so
    ''' the three can disagree.
    ''' </summary>
    Private injectionCycleTimeField As System.Nullable(Of Decimal)
    
    Private beginMonitorValueField As String
    
    Private endMonitorValueField As String
    
    ''' <summary>
    ''' There is no XmlElement attribute, but this is still serialized as an element named after the
    ''' property, because XmlSerializer includes public read/write properties by default.
    ''' </summary>
    Public Property GasLevelCode() As CalibrationInjectionGasLevelCodeType
        Get
            Return Me.gasLevelCodeField
        End Get
        Set
            Me.gasLevelCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property CalibrationGasValue() As String
        Get
            Return Me.calibrationGasValueField
        End Get
        Set
            Me.calibrationGasValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' DataType "date" writes only the calendar part as xs:date and drops any time of day, which is
    ''' why the hour and minute live in separate string properties.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=True)> _
    Public Property BeginDate() As System.Nullable(Of Date)
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' DataType "integer" maps xs:integer onto a String, so the value reaches code as text and is
    ''' never held as a number in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set
            Me.beginHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property BeginMinute() As String
        Get
            Return Me.beginMinuteField
        End Get
        Set
            Me.beginMinuteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=True)> _
    Public Property EndDate() As System.Nullable(Of Date)
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set
            Me.endHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)> _
    Public Property EndMinute() As String
        Get
            Return Me.endMinuteField
        End Get
        Set
            Me.endMinuteField = value
        End Set
    End Property
    
    ''' <summary>
    ''' For this Decimal?, an unknown cycle time is written as a nil element. A present value uses
    ''' XmlSerializer's invariant decimal text, so 12.5 is written with a dot under any culture.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property InjectionCycleTime() As System.Nullable(Of Decimal)
        Get
            Return Me.injectionCycleTimeField
        End Get
        Set
            Me.injectionCycleTimeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The monitor values are text with IsNullable:=False, so Nothing omits the element, whereas
    ''' the nullable properties above write nil; a reader of this row must handle both forms of
    ''' absence.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property BeginMonitorValue() As String
        Get
            Return Me.beginMonitorValueField
        End Get
        Set
            Me.beginMonitorValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property EndMonitorValue() As String
        Get
            Return Me.endMonitorValueField
        End Get
        Set
            Me.endMonitorValueField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Holds accuracy results at low, mid and high fuel levels, together with a test method code and a
''' reinstallation date and hour; everything except the code is kept as a string.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class FuelFlowmeterAccuracyData
    
    ''' <summary>
    ''' This is the only non-text member of the class, and as an enum it is written on every
    ''' serialization.
    ''' </summary>
    Private accuracyTestMethodCodeField As AccuracyTestMethodCodeType
    
    Private lowFuelAccuracyField As String
    
    Private midFuelAccuracyField As String
    
    Private highFuelAccuracyField As String
    
    ''' <summary>
    ''' The reinstallation moment has a date and an hour but no minute field, unlike the injection
    ''' classes.
    ''' </summary>
    Private reinstallationDateField As String
    
    Private reinstallationHourField As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property AccuracyTestMethodCode() As AccuracyTestMethodCodeType
        Get
            Return Me.accuracyTestMethodCodeField
        End Get
        Set
            Me.accuracyTestMethodCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property LowFuelAccuracy() As String
        Get
            Return Me.lowFuelAccuracyField
        End Get
        Set
            Me.lowFuelAccuracyField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MidFuelAccuracy() As String
        Get
            Return Me.midFuelAccuracyField
        End Get
        Set
            Me.midFuelAccuracyField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property HighFuelAccuracy() As String
        Get
            Return Me.highFuelAccuracyField
        End Get
        Set
            Me.highFuelAccuracyField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReinstallationDate() As String
        Get
            Return Me.reinstallationDateField
        End Get
        Set
            Me.reinstallationDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReinstallationHour() As String
        Get
            Return Me.reinstallationHourField
        End Get
        Set
            Me.reinstallationHourField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Summary for one gas level: mean measured and reference values, percent error and an APS
''' indicator, plus the injection rows behind them. The means and the error are stored as supplied,
''' not computed from the rows.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class HgSummaryData
    
    Private gasLevelCodeField As GasLevelCodeType
    
    ''' <summary>
    ''' The means are text as received; no parsing or averaging over HgInjectionData happens here.
    ''' </summary>
    Private meanMeasuredValueField As String
    
    Private meanReferenceValueField As String
    
    Private percentErrorField As String
    
    Private aPSIndicatorField As IndicatorType
    
    ''' <summary>
    ''' The rows are serialized as repeated HgInjectionData elements after the summary fields, in
    ''' list order; because the constructor creates the list, an absent section yields an empty
    ''' list.
    ''' </summary>
    Private hgInjectionDataField As System.Collections.Generic.List(Of HgInjectionData)
    
    Public Sub New()
        MyBase.New
        Me.hgInjectionDataField = New System.Collections.Generic.List(Of HgInjectionData)
    End Sub
    
    ''' <summary>
    ''' This is serialized as an element even without an attribute, and because it is an enum it
    ''' appears on every serialization.
    ''' </summary>
    Public Property GasLevelCode() As GasLevelCodeType
        Get
            Return Me.gasLevelCodeField
        End Get
        Set
            Me.gasLevelCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeanMeasuredValue() As String
        Get
            Return Me.meanMeasuredValueField
        End Get
        Set
            Me.meanMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeanReferenceValue() As String
        Get
            Return Me.meanReferenceValueField
        End Get
        Set
            Me.meanReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property PercentError() As String
        Get
            Return Me.percentErrorField
        End Get
        Set
            Me.percentErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property APSIndicator() As IndicatorType
        Get
            Return Me.aPSIndicatorField
        End Get
        Set
            Me.aPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("HgInjectionData")> _
    Public Property HgInjectionData() As System.Collections.Generic.List(Of HgInjectionData)
        Get
            Return Me.hgInjectionDataField
        End Get
        Set
            Me.hgInjectionDataField = value
        End Set
    End Property
    
End Class

''' <summary>
''' One injection row of an Hg summary, with a typed date and text for everything else.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class HgInjectionData
    
    ''' <summary>
    ''' This is a plain Date, not nullable, so it is always written. An instance whose date was
    ''' never set serializes as 0001-01-01, because xs:date keeps only the date part of Date's
    ''' default value.
    ''' </summary>
    Private injectionDateField As Date
    
    Private injectionHourField As String
    
    Private injectionMinuteField As String
    
    Private measuredValueField As String
    
    Private referenceValueField As String
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=False)> _
    Public Property InjectionDate() As Date
        Get
            Return Me.injectionDateField
        End Get
        Set
            Me.injectionDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The hour and minute use xs:integer text with IsNullable:=False, so unlike
    ''' CycleTimeInjectionData a Nothing value omits the element instead of writing nil.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=False)> _
    Public Property InjectionHour() As String
        Get
            Return Me.injectionHourField
        End Get
        Set
            Me.injectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=False)> _
    Public Property InjectionMinute() As String
        Get
            Return Me.injectionMinuteField
        End Get
        Set
            Me.injectionMinuteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property MeasuredValue() As String
        Get
            Return Me.measuredValueField
        End Get
        Set
            Me.measuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property ReferenceValue() As String
        Get
            Return Me.referenceValueField
        End Get
        Set
            Me.referenceValueField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Flat record that pairs an online and an offline calibration, each with a zero and an upscale
''' injection, so every quantity appears four times under distinct property names.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class OnlineOfflineCalibrationData
    
    Private onlineZeroReferenceValueField As String
    
    Private onlineUpscaleReferenceValueField As String
    
    Private offlineZeroReferenceValueField As String
    
    Private offlineUpscaleReferenceValueField As String
    
    Private onlineZeroMeasuredValueField As String
    
    Private onlineUpscaleMeasuredValueField As String
    
    Private offlineZeroMeasuredValueField As String
    
    Private offlineUpscaleMeasuredValueField As String
    
    Private onlineZeroCalibrationErrorField As String
    
    Private onlineUpscaleCalibrationErrorField As String
    
    Private offlineZeroCalibrationErrorField As String
    
    Private offlineUpscaleCalibrationErrorField As String
    
    ''' <summary>
    ''' One upscale gas level code is shared by the online and the offline upscale injections.
    ''' </summary>
    Private upscaleGasLevelCodeField As UpscaleGasCodeType
    
    Private onlineZeroAPSIndicatorField As IndicatorType
    
    Private onlineUpscaleAPSIndicatorField As IndicatorType
    
    Private offlineZeroAPSIndicatorField As IndicatorType
    
    Private offlineUpscaleAPSIndicatorField As IndicatorType
    
    ''' <summary>
    ''' Injection dates and hours are strings like the rest, and there are no minute fields here,
    ''' unlike CalibrationInjectionData.
    ''' </summary>
    Private onlineZeroInjectionDateField As String
    
    Private onlineUpscaleInjectionDateField As String
    
    Private offlineZeroInjectionDateField As String
    
    Private offlineUpscaleInjectionDateField As String
    
    Private onlineZeroInjectionHourField As String
    
    Private onlineUpscaleInjectionHourField As String
    
    Private offlineZeroInjectionHourField As String
    
    Private offlineUpscaleInjectionHourField As String
    
    ''' <summary>
    ''' XmlSerializer writes elements in the order the properties are declared (reference, measured,
    ''' error, gas code, APS, date, hour), so moving a property changes the element order in the
    ''' output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroReferenceValue() As String
        Get
            Return Me.onlineZeroReferenceValueField
        End Get
        Set
            Me.onlineZeroReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleReferenceValue() As String
        Get
            Return Me.onlineUpscaleReferenceValueField
        End Get
        Set
            Me.onlineUpscaleReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroReferenceValue() As String
        Get
            Return Me.offlineZeroReferenceValueField
        End Get
        Set
            Me.offlineZeroReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleReferenceValue() As String
        Get
            Return Me.offlineUpscaleReferenceValueField
        End Get
        Set
            Me.offlineUpscaleReferenceValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroMeasuredValue() As String
        Get
            Return Me.onlineZeroMeasuredValueField
        End Get
        Set
            Me.onlineZeroMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleMeasuredValue() As String
        Get
            Return Me.onlineUpscaleMeasuredValueField
        End Get
        Set
            Me.onlineUpscaleMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroMeasuredValue() As String
        Get
            Return Me.offlineZeroMeasuredValueField
        End Get
        Set
            Me.offlineZeroMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleMeasuredValue() As String
        Get
            Return Me.offlineUpscaleMeasuredValueField
        End Get
        Set
            Me.offlineUpscaleMeasuredValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroCalibrationError() As String
        Get
            Return Me.onlineZeroCalibrationErrorField
        End Get
        Set
            Me.onlineZeroCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleCalibrationError() As String
        Get
            Return Me.onlineUpscaleCalibrationErrorField
        End Get
        Set
            Me.onlineUpscaleCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroCalibrationError() As String
        Get
            Return Me.offlineZeroCalibrationErrorField
        End Get
        Set
            Me.offlineZeroCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleCalibrationError() As String
        Get
            Return Me.offlineUpscaleCalibrationErrorField
        End Get
        Set
            Me.offlineUpscaleCalibrationErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property UpscaleGasLevelCode() As UpscaleGasCodeType
        Get
            Return Me.upscaleGasLevelCodeField
        End Get
        Set
            Me.upscaleGasLevelCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroAPSIndicator() As IndicatorType
        Get
            Return Me.onlineZeroAPSIndicatorField
        End Get
        Set
            Me.onlineZeroAPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleAPSIndicator() As IndicatorType
        Get
            Return Me.onlineUpscaleAPSIndicatorField
        End Get
        Set
            Me.onlineUpscaleAPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroAPSIndicator() As IndicatorType
        Get
            Return Me.offlineZeroAPSIndicatorField
        End Get
        Set
            Me.offlineZeroAPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleAPSIndicator() As IndicatorType
        Get
            Return Me.offlineUpscaleAPSIndicatorField
        End Get
        Set
            Me.offlineUpscaleAPSIndicatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroInjectionDate() As String
        Get
            Return Me.onlineZeroInjectionDateField
        End Get
        Set
            Me.onlineZeroInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleInjectionDate() As String
        Get
            Return Me.onlineUpscaleInjectionDateField
        End Get
        Set
            Me.onlineUpscaleInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroInjectionDate() As String
        Get
            Return Me.offlineZeroInjectionDateField
        End Get
        Set
            Me.offlineZeroInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleInjectionDate() As String
        Get
            Return Me.offlineUpscaleInjectionDateField
        End Get
        Set
            Me.offlineUpscaleInjectionDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineZeroInjectionHour() As String
        Get
            Return Me.onlineZeroInjectionHourField
        End Get
        Set
            Me.onlineZeroInjectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OnlineUpscaleInjectionHour() As String
        Get
            Return Me.onlineUpscaleInjectionHourField
        End Get
        Set
            Me.onlineUpscaleInjectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineZeroInjectionHour() As String
        Get
            Return Me.offlineZeroInjectionHourField
        End Get
        Set
            Me.offlineZeroInjectionHourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OfflineUpscaleInjectionHour() As String
        Get
            Return Me.offlineUpscaleInjectionHourField
        End Get
        Set
            Me.offlineUpscaleInjectionHourField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Holds RATA results: the load-level count, relative accuracy and bias adjustment factor as text,
''' a frequency code, and a list of RATASummaryData rows. Each text value has a companion property
''' ending in an underscore that is hidden from XML, converts between the text and a Decimal?, and
''' validates on set.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.SerializableAttribute()> _
Public Class RATAData
    
    ''' <summary>
    ''' This is the raw text of the load-level count and is what XmlSerializer reads and writes. The
    ''' NumberOfLoadLevels_ view parses it on every get rather than caching a number.
    ''' </summary>
    Private numberOfLoadLevelsField As String
    
    Private relativeAccuracyField As String
    
    Private rATAFrequencyCodeField As RATAFrequencyCodeType
    
    Private overallBiasAdjustmentFactorField As String
    
    ''' <summary>
    ''' The constructor creates this list, and AreEnumValuesOK_ walks it; that method tolerates
    ''' Nothing here if the setter was given Nothing.
    ''' </summary>
    Private rATASummaryDataField As System.Collections.Generic.List(Of RATASummaryData)
    
    Public Sub New()
        MyBase.New
        Me.rATASummaryDataField = New System.Collections.Generic.List(Of RATASummaryData)
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property NumberOfLoadLevels() As String
        Get
            Return Me.numberOfLoadLevelsField
        End Get
        Set
            Me.numberOfLoadLevelsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property RelativeAccuracy() As String
        Get
            Return Me.relativeAccuracyField
        End Get
        Set
            Me.relativeAccuracyField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property RATAFrequencyCode() As RATAFrequencyCodeType
        Get
            Return Me.rATAFrequencyCodeField
        End Get
        Set
            Me.rATAFrequencyCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property OverallBiasAdjustmentFactor() As String
        Get
            Return Me.overallBiasAdjustmentFactorField
        End Get
        Set
            Me.overallBiasAdjustmentFactorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each summary row becomes its own RATASummaryData element, with no wrapper element around the
    ''' group.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("RATASummaryData")> _
    Public Property RATASummaryData() As System.Collections.Generic.List(Of RATASummaryData)
        Get
            Return Me.rATASummaryDataField
        End Get
        Set
            Me.rATASummaryDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this typed view out of the XML, so only the string property is serialized
    ''' and each value appears once.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property NumberOfLoadLevels_() As System.Nullable(Of Decimal)
        Get
            ' The stored text is parsed on each get. NumberStyles.Number accepts surrounding white
            ' space, a leading sign, a decimal point and group separators, so " 2 " gives 2 and
            ' "1,000" gives 1000 under the invariant culture.
            Dim temp As Decimal
            If Decimal.TryParse(NumberOfLoadLevels, NumberStyles.Number, CultureInfo.InvariantCulture, temp) Then
                Return temp
            End If
            ' Empty, Nothing or non-numeric text fails TryParse and yields a Decimal? with no
            ' value, so the "" the setter stores for Nothing reads back as Nothing.
            Return Nothing
        End Get
        Set(ByVal Value As System.Nullable(Of Decimal))
            ' The range check runs before any assignment, so a rejected value leaves the stored
            ' text unchanged.
            If Value.HasValue Then
                ' The inclusive bounds are checked on the unrounded value: 0.9 and 3.1 are
                ' rejected, while 1.4 passes and is stored as "1".
                If Value.Value < 1 OrElse Value.Value > 3 Then
                    ' The message goes out through RaiseMessage before the throw, and the
                    ' ArgumentOutOfRangeException carries no parameter name or text, so the
                    ' message code is the only description of the failure.
                    RaiseMessage(SeverityLevel.Warning, "BXQA-0093", String.Format("Number of load levels {0} must be between [1-3] inclusive.", Value.Value))
                    Throw New System.ArgumentOutOfRangeException()
                End If
                ' F0 rounds a Decimal midpoint away from zero, so 2.5 is stored as "3".
                ' String.Format and the TryParse in the getter both use the invariant culture, so
                ' the text reads back under any culture.
                NumberOfLoadLevels = String.Format(CultureInfo.InvariantCulture, "{0:F0}", Value.Value)
            Else
                ' Nothing stores an empty string rather than Nothing, so the element is still
                ' written, empty, instead of being omitted under IsNullable:=False.
                NumberOfLoadLevels = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Typed view over RelativeAccuracy that follows the same parse-on-get and validate-on-set
    ''' pattern as NumberOfLoadLevels_, but with two decimal places.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property RelativeAccuracy_() As System.Nullable(Of Decimal)
        Get
            Dim temp As Decimal
            If Decimal.TryParse(RelativeAccuracy, NumberStyles.Number, CultureInfo.InvariantCulture, temp) Then
                Return temp
            End If
            Return Nothing
        End Get
        Set(ByVal Value As System.Nullable(Of Decimal))
            If Value.HasValue Then
                ' The inclusive limits are checked before rounding, so 999.99 itself passes while
                ' 999.991 is rejected; -999.99 is the lowest accepted value.
                If Value.Value < -999.99 OrElse Value.Value > 999.99 Then
                    RaiseMessage(SeverityLevel.Warning, "BXQA-0094", String.Format("Relative accuracy {0} must be between [-999.99-999.99 inclusive.", Value.Value))
                    Throw New System.ArgumentOutOfRangeException()
                End If
                ' F2 writes exactly two decimals with the invariant dot, so 5 is stored as "5.00"
                ' and 12.345 as "12.35"; the getter then reads back 5.00 and 12.35 rather than the
                ' value originally set.
                RelativeAccuracy = String.Format(CultureInfo.InvariantCulture, "{0:F2}", Value.Value)
            Else
                ' As with the load levels, Nothing becomes an empty element rather than an omitted
                ' one.
                RelativeAccuracy = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Typed view over OverallBiasAdjustmentFactor, with three decimal places and a narrower range
    ''' than relative accuracy.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property OverallBiasAdjustmentFactor_() As System.Nullable(Of Decimal)
        Get
            Dim temp As Decimal
            If Decimal.TryParse(OverallBiasAdjustmentFactor, NumberStyles.Number, CultureInfo.InvariantCulture, temp) Then
                Return temp
            End If
            Return Nothing
        End Get
        Set(ByVal Value As System.Nullable(Of Decimal))
            If Value.HasValue Then
                ' The limits are inclusive at ±99.999: 99.999 passes, 100 and 99.9991 are
                ' rejected, and a passing 1.0004 is rounded to "1.000" by F3.
                If Value.Value < -99.999 OrElse Value.Value > 99.999 Then
                    RaiseMessage(SeverityLevel.Warning, "BXQA-0095", String.Format("Bias adjustment factor {0} must be between [-99.999,99.999] inclusive.", Value.Value))
                    Throw New System.ArgumentOutOfRangeException()
                End If
                ' Invariant F3 text such as "1.250" for 1.25 is what XmlSerializer writes, and the
                ' getter parses it back with the same invariant culture.
                OverallBiasAdjustmentFactor = String.Format(CultureInfo.InvariantCulture, "{0:F3}", Value.Value)
            Else
                OverallBiasAdjustmentFactor = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks the frequency code here and, through each row's own AreEnumValuesOK_, the
    ''' RATASummaryData rows. Each problem is reported through RaiseMessage with this class name and
    ''' the caller's errorDesc instead of stopping at the first one.
    ''' </summary>
    Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim rv As Boolean = True
        ' IsDefined catches integers cast into the enum that match no member, such as a value set
        ' from code. Blank is a defined member, so it passes here and is caught by the next check
        ' instead.
        If Not [Enum].IsDefined(GetType(RATAFrequencyCodeType), RATAFrequencyCode) Then
            RaiseMessage(SeverityLevel.Error, "BXQA-0091", String.Format("RATAFrequencyCode has illegal value '{0}'.", RATAFrequencyCode), Me.GetType().Name, errorDesc)
            rv = False
        End If
        ' Blank is a legal member of the enum but not an acceptable frequency, so it is reported
        ' as its own error, separately from undefined values.
        If RATAFrequencyCodeType.Blank = RATAFrequencyCode Then
            RaiseMessage(SeverityLevel.Error, "BXQA-0092", String.Format("RATAFrequencyCode cannot be blank."), Me.GetType().Name, errorDesc)
            rv = False
        End If
        ' The list can be Nothing if the setter was given Nothing, so it is tested before the
        ' loop; an empty list adds no failures.
        If Not (RATASummaryData Is Nothing) Then
            For Each x As RATASummaryData In RATASummaryData
                ' And rather than AndAlso means each row's check runs and raises its messages even
                ' after an earlier failure; rv turns False once any row returns False and stays
                ' False.
                rv = rv And x.AreEnumValuesOK_(errorDesc)
            Next
        End If
        ' The result is True only if the frequency code is defined, is not Blank, and every row
        ' passed.
        Return rv
    End Function
End Class

End Namespace
