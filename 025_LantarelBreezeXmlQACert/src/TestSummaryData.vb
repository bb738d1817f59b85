' Holds one test summary record that is read from and written to XML, with its header fields, a
' mixed list of detail records and three lists of related data. The Items list carries whichever
' detail type matches TestTypeCode, and the Add and Get helpers and AreEnumValuesOK_ all branch on
' that code, so TestTypeCode must be set before any of them is used. Dates and times are stored as
' separate strings for the XML form. Nullable Date properties parse those strings and write them
' back. For Appendix E tests, LoadAECurveFunctions builds an AECurveFunctions object from Items
' that sorts the runs by heat input rate and interpolates NOx rates between them.
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.XmlQACert
''' <summary>
''' XmlRoot with an empty namespace and IsNullable False makes this class a root element with no
''' namespace. DebuggerStepThrough makes the debugger step over all of these members, including the
''' validation and interpolation code further down.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class TestSummaryData

   ''' <summary>
   ''' Backing field for the element written as StackPipeID or UnitID. The name used is chosen by
   ''' USPIDElementName and not stored anywhere.
   ''' </summary>
   Private uspidField As String
   Private testTypeCodeField As TestTypeCodeType
   Private monitoringSystemIDField As String
   Private componentIDField As String
   Private spanScaleCodeField As SpanScaleCodeType
   Private testNumberField As String
   Private testReasonCodeField As TestReasonCodeType
   Private testDescriptionField As String
   Private testResultCodeField As TestSummaryTestResultCodeType
   ''' <summary>
   ''' Begin and end dates, hours and minutes are kept as the raw strings from the XML. The
   ''' BeginDateTime_, BeginDateHour_, EndDateTime_ and EndDateHour_ properties below parse them
   ''' into dates and format dates back into them.
   ''' </summary>
   Private beginDateField As String
   Private beginHourField As String
   Private beginMinuteField As String
   Private endDateField As String
   Private endHourField As String
   Private endMinuteField As String
   ''' <summary>
   ''' Enum fields such as this one can hold any integer after deserialization or assignment, which
   ''' is why AreEnumValuesOK_ checks each of them with Enum.IsDefined.
   ''' </summary>
   Private gracePeriodIndicatorField As IndicatorType
   ''' <summary>
   ''' Year and Quarter are strings such as "2012" and "3". FirstDateInQuarter_ is the typed view
   ''' over both.
   ''' </summary>
   Private yearField As String
   Private quarterField As String
   Private testCommentField As String
   Private injectionProtocolCodeField As InjectionProtocolCodeType
   ''' <summary>
   ''' Created empty here so that a new instance can be passed straight to the Add helpers, to the
   ''' validation loops and to AECurveFunctions without a null check. It holds detail objects of any
   ''' of the types listed on the Items property, mixed in one list.
   ''' </summary>
   Private itemsField As System.Collections.ArrayList = New System.Collections.ArrayList()
   ''' <summary>
   ''' Also created empty, although AreEnumValuesOK_ still checks it for Nothing because the public
   ''' setter can replace it.
   ''' </summary>
   Private testQualificationDataField As System.Collections.Generic.List(Of TestQualificationData) = New System.Collections.Generic.List(Of TestQualificationData)()
   Private protocolGasDataField As System.Collections.Generic.List(Of ProtocolGasData) = New System.Collections.Generic.List(Of ProtocolGasData)()
   Private airEmissionTestingDataField As System.Collections.Generic.List(Of AirEmissionTestingData) = New System.Collections.Generic.List(Of AirEmissionTestingData)()

   ''' <summary>
   ''' XmlChoiceIdentifier links this value to USPIDElementName. The serializer reads that property
   ''' to decide whether to write the string as a StackPipeID or a UnitID element.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)), _
    System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)), _
    System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
   Public Property USPID() As String
      Get
         Return Me.uspidField
      End Get
      Set(ByVal value As String)
         Me.uspidField = value
      End Set
   End Property

   ''' <summary>
   ''' The element name is worked out again on every read from the current USPID, by asking
   ''' UnitStackPipeIDFunctions.IsStackOrPipeID. Any value passed to the setter is discarded,
   ''' including one the serializer supplies while reading. So the element name used for writing
   ''' always follows the ID text, not the element it was read from.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnoreAttribute()> _
   Public Property USPIDElementName() As USPIDChoiceType
      Get
         Dim _rtn As USPIDChoiceType
         ' A true result picks StackPipeID. Every other result picks UnitID, so there is no third
         ' outcome.
         If (Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(Me.USPID)) Then
            _rtn = USPIDChoiceType.StackPipeID
         Else
            _rtn = USPIDChoiceType.UnitID
         End If
         Return _rtn
      End Get
      Set(ByVal value As USPIDChoiceType)
      End Set
   End Property

   ''' <summary>
   ''' Every branch in AreEnumValuesOK_ and the guard in each Add or Get helper depends on this
   ''' code. Changing it after Items has been filled can make the existing items fail validation.
   ''' </summary>
   Public Property TestTypeCode() As TestTypeCodeType
      Get
         Return Me.testTypeCodeField
      End Get
      Set(ByVal value As TestTypeCodeType)
         Me.testTypeCodeField = value
      End Set
   End Property

   ''' <summary>
   ''' With IsNullable False the serializer leaves this element out when the value is Nothing
   ''' instead of writing a nil element. The same applies to each property below marked this way.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property MonitoringSystemID() As String
      Get
         Return Me.monitoringSystemIDField
      End Get
      Set(ByVal value As String)
         Me.monitoringSystemIDField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property ComponentID() As String
      Get
         Return Me.componentIDField
      End Get
      Set(ByVal value As String)
         Me.componentIDField = value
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

   Public Property TestNumber() As String
      Get
         Return Me.testNumberField
      End Get
      Set(ByVal value As String)
         Me.testNumberField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property TestReasonCode() As TestReasonCodeType
      Get
         Return Me.testReasonCodeField
      End Get
      Set(ByVal value As TestReasonCodeType)
         Me.testReasonCodeField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property TestDescription() As String
      Get
         Return Me.testDescriptionField
      End Get
      Set(ByVal value As String)
         Me.testDescriptionField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property TestResultCode() As TestSummaryTestResultCodeType
      Get
         Return Me.testResultCodeField
      End Get
      Set(ByVal value As TestSummaryTestResultCodeType)
         Me.testResultCodeField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property BeginDate() As String
      Get
         Return Me.beginDateField
      End Get
      Set(ByVal value As String)
         Me.beginDateField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property BeginHour() As String
      Get
         Return Me.beginHourField
      End Get
      Set(ByVal value As String)
         Me.beginHourField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property BeginMinute() As String
      Get
         Return Me.beginMinuteField
      End Get
      Set(ByVal value As String)
         Me.beginMinuteField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property EndDate() As String
      Get
         Return Me.endDateField
      End Get
      Set(ByVal value As String)
         Me.endDateField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property EndHour() As String
      Get
         Return Me.endHourField
      End Get
      Set(ByVal value As String)
         Me.endHourField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property EndMinute() As String
      Get
         Return Me.endMinuteField
      End Get
      Set(ByVal value As String)
         Me.endMinuteField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property GracePeriodIndicator() As IndicatorType
      Get
         Return Me.gracePeriodIndicatorField
      End Get
      Set(ByVal value As IndicatorType)
         Me.gracePeriodIndicatorField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property Year() As String
      Get
         Return Me.yearField
      End Get
      Set(ByVal value As String)
         Me.yearField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property Quarter() As String
      Get
         Return Me.quarterField
      End Get
      Set(ByVal value As String)
         Me.quarterField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property TestComment() As String
      Get
         Return Me.testCommentField
      End Get
      Set(ByVal value As String)
         Me.testCommentField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
   Public Property InjectionProtocolCode() As InjectionProtocolCodeType
      Get
         Return Me.injectionProtocolCodeField
      End Get
      Set(ByVal value As InjectionProtocolCodeType)
         Me.injectionProtocolCodeField = value
      End Set
   End Property

   ''' <summary>
   ''' Each XmlElement attribute pairs an element name with a detail type. On writing, an item is
   ''' written under the name that matches its runtime type. On reading, each of these elements
   ''' becomes an instance of the paired type in the same list, in document order.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("AppECorrelationTestSummaryData", GetType(AppECorrelationTestSummaryData)), _
    System.Xml.Serialization.XmlElementAttribute("CalibrationInjectionData", GetType(CalibrationInjectionData)), _
    System.Xml.Serialization.XmlElementAttribute("CycleTimeSummaryData", GetType(CycleTimeSummaryData)), _
    System.Xml.Serialization.XmlElementAttribute("FlowToLoadCheckData", GetType(FlowToLoadCheckData)), _
    System.Xml.Serialization.XmlElementAttribute("FlowToLoadReferenceData", GetType(FlowToLoadReferenceData)), _
    System.Xml.Serialization.XmlElementAttribute("FuelFlowToLoadBaselineData", GetType(FuelFlowToLoadBaselineData)), _
    System.Xml.Serialization.XmlElementAttribute("FuelFlowToLoadTestData", GetType(FuelFlowToLoadTestData)), _
    System.Xml.Serialization.XmlElementAttribute("FuelFlowmeterAccuracyData", GetType(FuelFlowmeterAccuracyData)), _
    System.Xml.Serialization.XmlElementAttribute("HgSummaryData", GetType(HgSummaryData)), _
    System.Xml.Serialization.XmlElementAttribute("LinearitySummaryData", GetType(LinearitySummaryData)), _
    System.Xml.Serialization.XmlElementAttribute("OnlineOfflineCalibrationData", GetType(OnlineOfflineCalibrationData)), _
    System.Xml.Serialization.XmlElementAttribute("RATAData", GetType(RATAData)), _
    System.Xml.Serialization.XmlElementAttribute("TransmitterTransducerData", GetType(TransmitterTransducerData)), _
    System.Xml.Serialization.XmlElementAttribute("UnitDefaultTestData", GetType(UnitDefaultTestData))> _
   Public Property Items() As System.Collections.ArrayList
      Get
         Return Me.itemsField
      End Get
      Set(ByVal value As System.Collections.ArrayList)
         Me.itemsField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute("TestQualificationData")> _
   Public Property TestQualificationData() As System.Collections.Generic.List(Of TestQualificationData)
      Get
         Return Me.testQualificationDataField
      End Get
      Set(ByVal value As System.Collections.Generic.List(Of TestQualificationData))
         Me.testQualificationDataField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute("ProtocolGasData")> _
   Public Property ProtocolGasData() As System.Collections.Generic.List(Of ProtocolGasData)
      Get
         Return Me.protocolGasDataField
      End Get
      Set(ByVal value As System.Collections.Generic.List(Of ProtocolGasData))
         Me.protocolGasDataField = value
      End Set
   End Property

   <System.Xml.Serialization.XmlElementAttribute("AirEmissionTestingData")> _
   Public Property AirEmissionTestingData() As System.Collections.Generic.List(Of AirEmissionTestingData)
      Get
         Return Me.airEmissionTestingDataField
      End Get
      Set(ByVal value As System.Collections.Generic.List(Of AirEmissionTestingData))
         Me.airEmissionTestingDataField = value
      End Set
   End Property

   ''' <summary>
   ''' Built from one Appendix E test summary. It keeps each valid run keyed by its average hourly
   ''' heat input rate, in ascending order, and records the highest NOx point and the heat rate
   ''' range. GetNOxRate then maps any heat rate in that range onto the piecewise linear curve
   ''' through the runs. The object is a snapshot: later changes to the summary's Items do not reach
   ''' it.
   ''' </summary>
   Public Class AECurveFunctions
      ''' <summary>
      ''' Key is the run's average hourly heat input rate and value is the run's details. SortedList
      ''' keeps keys ascending, so index 0 is the lowest heat rate point and index Count-1 the
      ''' highest. GetNOxRate relies on that order.
      ''' </summary>
      Private mSortedCurves As New SortedList(Of Decimal, HRDetails)

      ''' <summary>
      ''' One run's operating level, mean reference value and F-factor. These values are fixed at
      ''' construction and exposed read-only.
      ''' </summary>
      Friend Class HRDetails
         Private mOperatingLevel As Decimal
         Public ReadOnly Property OperatingLevel() As Decimal
            Get
               Return Me.mOperatingLevel
            End Get
         End Property

         Private mMeanReferenceValue As Decimal
         Public ReadOnly Property MeanReferenceValue() As Decimal
            Get
               Return Me.mMeanReferenceValue
            End Get
         End Property

         Private mFFactor As Decimal
         Public ReadOnly Property FFactor() As Decimal
            Get
               Return Me.mFFactor
            End Get
         End Property

         ''' <summary>
         ''' Private parameterless constructor, so an instance can only be made with all three
         ''' values supplied.
         ''' </summary>
         Private Sub New()
         End Sub

         Friend Sub New(ByVal ol As Decimal, ByVal mr As Decimal, ByVal ff As Decimal)
            Me.mOperatingLevel = ol
            Me.mMeanReferenceValue = mr

            Me.mFFactor = ff
         End Sub
      End Class

      ''' <summary>
      ''' Starts at 0, so a run only becomes the highest NOx point if its mean reference value is
      ''' above 0. If no run qualifies, HighestNOxRateSegment keeps its default of 0.
      ''' </summary>
      Private mHighestNOxRate As Decimal = 0D
      Public ReadOnly Property HighestNOxRate() As Decimal
         Get
            Return Me.mHighestNOxRate
         End Get
      End Property

      ''' <summary>
      ''' Operating level of the run whose mean reference value set HighestNOxRate. When two runs
      ''' tie, the first one read keeps it, because the comparison is strictly greater than.
      ''' </summary>
      Private mHighestNOxRateSegment As Decimal
      Public ReadOnly Property HighestNOxRateSegment() As Decimal
         Get
            Return Me.mHighestNOxRateSegment
         End Get
      End Property

      ''' <summary>
      ''' Sentinels so that the first accepted run sets both bounds. The constructor resets them to
      ''' 0 if no run was accepted.
      ''' </summary>
      Private mLowestHIRate As Decimal = Decimal.MaxValue
      Private mHighestHIRate As Decimal = Decimal.MinValue

      ''' <summary>
      ''' Copy of the curve count, taken once at the end of the constructor. GetNOxRate uses it for
      ''' its minimum-points check and for index arithmetic. It always equals CurveCount, because
      ''' nothing adds curves after construction.
      ''' </summary>
      Private mCount As Integer

      Public ReadOnly Property CurveCount() As Integer
         Get
            Return Me.mSortedCurves.Count
         End Get
      End Property

      ''' <summary>
      ''' Taken from the summary's begin date and time. It becomes Date.MinValue when those strings
      ''' do not parse.
      ''' </summary>
      Private mTestDate As Date
      Public ReadOnly Property TestDateTime() As Date
         Get
            Return Me.mTestDate
         End Get
      End Property

      ''' <summary>
      ''' Set once in the constructor and only read through this property.
      ''' </summary>
      Private mExpirationDate As Date
      Public ReadOnly Property ExprirationDateTime() As Date
         Get
            Return Me.mExpirationDate
         End Get
      End Property

      ''' <summary>
      ''' Walks the summary's Items once. Items that are not AppECorrelationTestSummaryData, or that
      ''' lack any of the four needed values, are skipped with warning BXQA-0074. Runs whose heat
      ''' rate is already a key are skipped with BXQA-0073, so the first run with a given heat rate
      ''' wins. Each accepted run updates the highest NOx point and the heat rate bounds.
      ''' </summary>
      Friend Sub New(ByVal tsd As TestSummaryData)

         'They want to be able to use this tool to determine valid AppE heat rates and NOx emission rates for months that
         '   are past the current expiration date that the data for this Appendix E test has.  This may be a situation
         '   caused by the CEM System being offline for so long that the Test expired before it could be recertified,
         '   they want to be able to enter their own dates for the month they wish to determine the AppE heat rate for.
         Me.mTestDate = tsd.BeginDateTime_.GetValueOrDefault()
         ' The date from GetFirstDateInQuarter for the test date, plus 63 months. For example, if
         ' that call gives 2010-04-01, the result is 2015-07-01. With no parsable begin date this
         ' works from Date.MinValue.
         Me.mExpirationDate = CalendarRoutines.GetFirstDateInQuarter(Me.mTestDate).AddMonths(63)

         ' Items is not filtered by type before the loop, so a non-Appendix E summary reaching
         ' here would produce one warning per item. LoadAECurveFunctions blocks that case by
         ' checking the test type first.
         For Each item As Object In tsd.Items
            Dim atsd As AppECorrelationTestSummaryData = TryCast(item, AppECorrelationTestSummaryData)
            If (atsd Is Nothing) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0074", String.Format("One or more in the AppECorrelationTestSummary of test '{0}'.", tsd.TestNumber))
               Continue For
            End If

            ' All four values are needed. The heat rate is the key, and the other three fill
            ' HRDetails. A run missing any of them is dropped as a whole, not partly stored.
            If (atsd.OperatingLevelForRun_.HasValue = False) OrElse _
               (atsd.MeanReferenceValue_.HasValue = False) OrElse _
               (atsd.AverageHourlyHeatInputRate_.HasValue = False) OrElse _
               (atsd.FFactor_.HasValue = False) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0074", String.Format("One or more in the AppECorrelationTestSummary of test '{0}'.", tsd.TestNumber))
               Continue For
            End If


            ' Rejecting duplicate keys keeps every pair of neighbouring keys distinct. This is
            ' what keeps the interpolation denominator in GetNOxRate from being zero.
            ' SortedList.Add would also throw on a duplicate key.
            If (Me.mSortedCurves.Keys.Contains(atsd.AverageHourlyHeatInputRate_.Value)) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0073", String.Format("The heat rate for operating level '{0}' duplicates an existing heat rate for test '{1}', operating level will be ignored.", atsd.OperatingLevelForRun_.GetValueOrDefault(), tsd.TestNumber))
               Continue For
            End If

            Me.mSortedCurves.Add(atsd.AverageHourlyHeatInputRate_.Value, _
                       New HRDetails(atsd.OperatingLevelForRun_.Value, _
                                     atsd.MeanReferenceValue_.Value, _
                                     atsd.FFactor_.Value _
                                    ) _
                      )

            ' Tracks the run with the largest mean reference value, independent of heat rate
            ' order. For example, runs with means 0.25, 0.40 and 0.32 leave 0.40 and that run's
            ' operating level.
            If (atsd.MeanReferenceValue_.Value > Me.mHighestNOxRate) Then
               Me.mHighestNOxRate = atsd.MeanReferenceValue_.Value
               Me.mHighestNOxRateSegment = atsd.OperatingLevelForRun_.Value
            End If

            ' After the loop these two bounds equal the first and last keys of mSortedCurves. The
            ' IsHIRate checks and the range check in GetNOxRate compare against them.
            If (atsd.AverageHourlyHeatInputRate_.Value > Me.mHighestHIRate) Then
               Me.mHighestHIRate = atsd.AverageHourlyHeatInputRate_.Value
            End If

            If (atsd.AverageHourlyHeatInputRate_.Value < Me.mLowestHIRate) Then
               Me.mLowestHIRate = atsd.AverageHourlyHeatInputRate_.Value
            End If
         Next

         ' With no accepted runs both bounds fall back to 0. Then any positive heat rate counts as
         ' above the highest test point, and any negative one as below the lowest.
         If (Me.mHighestHIRate = Decimal.MinValue) Then Me.mHighestHIRate = 0D
         If (Me.mLowestHIRate = Decimal.MaxValue) Then Me.mLowestHIRate = 0D

         ' May be 0 or 1 here. GetNOxRate refuses to interpolate in those cases instead of the
         ' constructor failing.
         Me.mCount = Me.mSortedCurves.Count
      End Sub

      ''' <summary>
      ''' Strict comparison, so a heat rate equal to the lowest test point is not below it.
      ''' GetNOxRate does not treat below-range rates as an error: it returns the lowest point's
      ''' values.
      ''' </summary>
      Public Function IsHIRateBelowLowestTestPoint(ByVal heatrate As Decimal) As Boolean
         Return heatrate < Me.mLowestHIRate
      End Function

      ''' <summary>
      ''' Strict comparison. A heat rate exactly at the highest point is interpolated normally by
      ''' GetNOxRate, while anything above it makes GetNOxRate return False with an error. Callers
      ''' can check here first to avoid that message.
      ''' </summary>
      Public Function IsHIRateAboveHighestTestPoint(ByVal heatrate As Decimal) As Boolean
         Return heatrate > Me.mHighestHIRate
      End Function

      ''' <summary>
      ''' Returns True with an interpolated NOx rate and segment when the heat rate lies within the
      ''' curve. Below the lowest point it also returns True, with the lowest point's mean reference
      ''' value and operating level. It returns False when there are fewer than two curves, with
      ''' both outputs set to Nothing. It also returns False above the highest point, with both
      ''' outputs set from that highest point.
      ''' </summary>
      Public Function GetNOxRate(ByVal heatrate As Decimal, ByRef NOxRate As Nullable(Of Decimal), ByRef segment As Nullable(Of Decimal)) As Boolean
         'Fuel-specific emission  rates "represent the average emission rate (lbs/million Btu) for each load level during the correlation testing." Part 75 Appendix E section 3.2.6 page 407
         'Fuel-specific F-factors (boiler type specific if appropriate) from 72.2 are used to compute heat input to the unit based upon diluent monitoring system data

         If (Me.mCount < 2) Then
            ' Two points is the least that defines one line segment. Below that, the outputs are
            ' cleared so a caller cannot use stale values.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0075", "Unable to interpolate Appendix E NOx rates without at least two curves.  The EPA minimum is four.", "CurveCount=" & Me.mCount.ToString)
            NOxRate = Nothing
            segment = Nothing
            Return False
         End If

         ' Negative rates are not rejected: they are clamped to 0 and processed. If the lowest
         ' test point is above 0, the result is the lowest point's values.
         If (heatrate < 0D) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BXQA-0076", "Heat input rate cannot be less than 0.  Software will use 0 to calculate Appendix E NOx Rate.")
            heatrate = 0D
         ElseIf (heatrate > Me.mHighestHIRate) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0077", "Invalid procedural call.  NOx Rate cannot be interpolated when heat rate is above highest heat rate defined by curve.")
            ' Index mCount-1 is the highest heat rate point because the keys are sorted ascending.
            ' The caller still gets that point's values even though the call returns False.
            NOxRate = Me.mSortedCurves.Values(Me.mCount - 1).MeanReferenceValue
            segment = Me.mSortedCurves.Values(Me.mCount - 1).OperatingLevel
            Return False
         End If

         'Before we find any segment, set the segment to the lowest cited operating level.
         NOxRate = Me.mSortedCurves.Values(0).MeanReferenceValue
         ' These defaults stay in place when the scan below runs off the bottom, which happens
         ' only when the heat rate is below the lowest key.
         segment = Me.mSortedCurves.Values(0).OperatingLevel
         ' The segment is from Keys(i) to Keys(i+1), so i starts at the second-highest key. It
         ' moves down until Keys(i) is no greater than the heat rate, ending at the lower end of
         ' the bracketing segment, or at -1. Example: keys 100, 200, 300 and heat rate 250 stop at
         ' i = 1. Heat rate 50 runs down to i = -1.
         Dim i As Integer = Me.mCount - 2
         ' The highest key is never tested here. Heat rates above it have already returned, and a
         ' heat rate equal to it stops at i = mCount-2 and interpolates to exactly the highest
         ' point's mean value.
         While (i >= 0) AndAlso (heatrate < Me.mSortedCurves.Keys(i))
            i -= 1
         End While

         'If we found a good lower end of the segment in which the heatrate lies, figure out the NOx rate interpolated using the bounding segments.
         If (i >= 0) Then
            'Where X1,Y1 is first test point and X2,Y2 is the second, solve for Y, the interpolate.
            '   (X - X1)/(X2 - X1) = (Y - Y1)/(Y2 - Y1)
            NOxRate = ((heatrate - Me.mSortedCurves.Keys(i)) / (Me.mSortedCurves.Keys(i + 1) - Me.mSortedCurves.Keys(i))) * _
                        (Me.mSortedCurves.Values(i + 1).MeanReferenceValue - Me.mSortedCurves.Values(i).MeanReferenceValue) + _
                        Me.mSortedCurves.Values(i).MeanReferenceValue
            ' The reported segment is the upper point's operating level. Example: keys 100, 200,
            ' 300 with means 0.2, 0.3, 0.5 and heat rate 250 give (50/100)*0.2+0.3 = 0.4, with the
            ' segment of the 300 point. A heat rate equal to a key gives that key's own mean
            ' value.
            segment = Me.mSortedCurves.Values(i + 1).OperatingLevel
         End If

         ' Reached both after interpolation and when the heat rate was below the curve, so True
         ' does not mean the rate was inside the tested range.
         Return True
      End Function
   End Class

   ''' <summary>
   ''' Returns Nothing, with error BXQA-0069, when the test is not a linearity. Otherwise it returns
   ''' the linearity summary whose gas level matches lvl, or Nothing when none matches.
   ''' </summary>
   Public Function GetLinearityGasSummary_(ByVal lvl As GasLevelCodeType) As LinearitySummaryData
      Dim _rtn As LinearitySummaryData = Nothing

      If (Me.TestTypeCode <> TestTypeCodeType.LINE) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0069", _
                                     String.Format("Attempting to find a Linearity Summary for a non-Linearity '{0}' test.", FirstEnumName(Me.TestTypeCode)) _
                                    )
         Return _rtn
      End If

      ' The whole list is scanned without stopping, so when several summaries share a gas level,
      ' the last one in Items is returned.
      For Each lsd As Object In Me.Items
         ' CType expects every item in a linearity test to be a LinearitySummaryData. Any other
         ' type raises InvalidCastException here.
         Dim sd As LinearitySummaryData = CType(lsd, LinearitySummaryData)
         If (sd.GasLevelCode = lvl) Then
            _rtn = sd
         End If
      Next

      Return _rtn
   End Function

   ''' <summary>
   ''' Callers must handle Nothing, which is returned with error BXQA-0078 when the test type is not
   ''' APPE. Each call builds a fresh curve object from the current Items.
   ''' </summary>
   Public Function LoadAECurveFunctions() As AECurveFunctions
      If (Me.TestTypeCode <> TestTypeCodeType.APPE) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0078", _
                                     String.Format("Attempting to find a Appendix E data for a non-AppE '{0}' test.", FirstEnumName(Me.TestTypeCode)) _
                                    )
         Return Nothing
      End If

      ' All curve loading, skipping of incomplete or duplicate runs and their warnings happen
      ' inside this constructor call.
      Return New AECurveFunctions(Me)
   End Function

   ''' <summary>
   ''' The type check only reports: after error BXQA-0070 the summary is still added, so a wrong
   ''' TestTypeCode does not stop the list from growing.
   ''' </summary>
   Public Sub AddLinearityGasSummary_(ByVal lsd As LinearitySummaryData)
      If (Me.TestTypeCode <> TestTypeCodeType.LINE) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0070", _
                                     String.Format("Attempting to add a Linearity Summary to a non-Linearity '{0}' test.", FirstEnumName(Me.TestTypeCode)) _
                                    )
      End If

      ' Adds to the end with no duplicate check on gas level. GetLinearityGasSummary_ will then
      ' return the last one added for a level.
      Me.Items.Add(lsd)
   End Sub

   ''' <summary>
   ''' Same pattern as the linearity adder. Error BXQA-0071 is raised for a non-F2LREF test, and the
   ''' item is still appended.
   ''' </summary>
   Public Sub AddStackFlowToLoadReference_(ByVal sfr As FlowToLoadReferenceData)
      If (Me.TestTypeCode <> TestTypeCodeType.F2LREF) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0071", _
                                     String.Format("Attempting to add a Flow-to-Load Reference Summary to a non-Flow-to-Load '{0}' test.", FirstEnumName(Me.TestTypeCode)) _
                                    )
      End If

      ' AreEnumValuesOK_ later accepts only FlowToLoadReferenceData in an F2LREF test. A reference
      ' added to another test type is reported there as invalid.
      Me.Items.Add(sfr)
   End Sub

   ''' <summary>
   ''' Error BXQA-0072 for a non-F2LCHK test does not prevent the append.
   ''' </summary>
   Public Sub AddStackFlowToLoadCheck_(ByVal sfc As FlowToLoadCheckData)
      If (Me.TestTypeCode <> TestTypeCodeType.F2LCHK) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0072", _
                                     String.Format("Attempting to add a Flow-to-Load Check Summary to a non-Flow-to-Load '{0}' test.", FirstEnumName(Me.TestTypeCode)) _
                                    )
      End If

      ' Items of any listed type can coexist in the list. Only the validation pass checks that
      ' they match the test type.
      Me.Items.Add(sfc)
   End Sub

   '----------------------------------------------------------------------------------------------
   '                                            Validate some data by test type
   '----------------------------------------------------------------------------------------------
   Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
      ' Starts as True and is only ever lowered. Each failed rule raises its own error and the
      ' checks carry on, so one call reports every problem at once. Rules are applied in order:
      ' first that each enum value is defined, then the rules for the current TestTypeCode, then
      ' the validation of every TestQualificationData entry. errorDesc is passed to every message
      ' and to every child check.
      Dim _rtn As Boolean = True

      ' An undefined code will not match any Case below, so only the general checks and the
      ' qualification data checks still run for it.
      If ([Enum].IsDefined(GetType(TestTypeCodeType), Me.TestTypeCode) = False) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0033", _
                                     String.Format("TestTypeCode has illegal value '{0}.", FirstEnumName(Me.TestTypeCode)), _
                                     Me.GetType.Name, errorDesc _
                                    )
         _rtn = False
      End If

      If ([Enum].IsDefined(GetType(SpanScaleCodeType), Me.SpanScaleCode) = False) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0034", _
                                     String.Format("SpanScaleCode has illegal value '{0}.", FirstEnumName(Me.SpanScaleCode)), _
                                     Me.GetType.Name, errorDesc _
                                    )
         _rtn = False
      End If

      If ([Enum].IsDefined(GetType(TestReasonCodeType), Me.TestReasonCode) = False) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0035", _
                                     String.Format("TestReasonCode has illegal value '{0}'.", FirstEnumName(Me.TestReasonCode)), _
                                     Me.GetType.Name, errorDesc _
                                    )
         _rtn = False
      End If

      If ([Enum].IsDefined(GetType(TestSummaryTestResultCodeType), Me.TestResultCode) = False) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0036", _
                                     String.Format("TestResultCode has illegal value '{0}'.", FirstEnumName(Me.TestResultCode)), _
                                     Me.GetType.Name, errorDesc _
                                    )
         _rtn = False
      End If

      If ([Enum].IsDefined(GetType(IndicatorType), Me.GracePeriodIndicator) = False) Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                     "BXQA-0037", _
                                     String.Format("GracePeriodIndicator has illegal value '{0}'.", FirstEnumName(Me.GracePeriodIndicator)), _
                                     Me.GetType.Name, errorDesc _
                                    )
         _rtn = False
      End If

      ' Test types without a Case here get no rules on span scale, reason, result, grace period or
      ' item types.
      Select Case Me.TestTypeCode
         Case TestTypeCodeType.F2LCHK
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0038", _
                                           String.Format("SpanScaleCode must be blank for a Stack Flow-to-Load Check."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            ' A Select with only the forbidden values listed. Every other reason code is accepted
            ' without a message.
            Select Case Me.TestReasonCode
               Case TestReasonCodeType.Blank, TestReasonCodeType.INITIAL, TestReasonCodeType.RECERT
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0039", _
                                              String.Format("Illegal TestReasonCode of '{0}' used for a Stack Flow-to-Load Check.", FirstEnumName(Me.TestReasonCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            Select Case Me.TestResultCode
               Case TestSummaryTestResultCodeType.Blank, TestSummaryTestResultCodeType.ABORTED, TestSummaryTestResultCodeType.IGNORED, TestSummaryTestResultCodeType.INC
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0040", _
                                              String.Format("Illegal TestResultCode of '{0}' used for a Stack Flow-to-Load Check.", FirstEnumName(Me.TestResultCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            If (Me.GracePeriodIndicator <> IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0041", _
                                           String.Format("GracePeriodIndicator must be blank for a Stack Flow-to-Load Check."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            ' Every item must be FlowToLoadCheckData. Each foreign item raises BXQA-0042
            ' separately, and an empty list passes.
            For Each fc As Object In Me.Items
               Dim sfc As FlowToLoadCheckData = TryCast(fc, FlowToLoadCheckData)
               If (sfc IsNot Nothing) Then
                  ' VB And evaluates both sides, so the child check runs and reports its own
                  ' errors even after _rtn is already False. AndAlso would skip it.
                  _rtn = _rtn And sfc.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0042", _
                                              String.Format("Invalid data type specified for Stack Flow-to-Load Check data."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
               End If
            Next

         Case TestTypeCodeType.F2LREF
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0043", _
                                           String.Format("SpanScaleCode must be blank for a Stack Flow-to-Load Reference."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.TestReasonCode <> TestReasonCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0044", _
                                           String.Format("TestReasonCode must be blank for a Stack Flow-to-Load Reference."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.TestResultCode <> TestSummaryTestResultCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0045", _
                                           String.Format("TestResultCode must be blank for a Stack Flow-to-Load Reference."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.GracePeriodIndicator <> IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0046", _
                                           String.Format("GracePeriodIndicator must be blank for a Stack Flow-to-Load Reference."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            For Each fr As Object In Me.Items
               Dim sfr As FlowToLoadReferenceData = TryCast(fr, FlowToLoadReferenceData)
               If (sfr IsNot Nothing) Then
                  _rtn = _rtn And sfr.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0047", _
                                              String.Format("Invalid data type specified for Stack Flow-to-Load Reference data."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
               End If
            Next

         Case TestTypeCodeType.FF2LBAS
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0048", _
                                           String.Format("SpanScaleCode must be blank for a Fuel Flow-to-Load Baseline."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.TestReasonCode <> TestReasonCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0049", _
                                           String.Format("TestReasonCode must be blank for a Fuel Flow-to-Load Baseline."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.TestResultCode <> TestSummaryTestResultCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0050", _
                                           String.Format("TestResultCode must be blank for a Fuel Flow-to-Load Baseline."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.GracePeriodIndicator <> IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0051", _
                                           String.Format("GracePeriodIndicator must be blank for a Fuel Flow-to-Load Baseline."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            For Each fb As Object In Me.Items
               Dim sfb As FuelFlowToLoadBaselineData = TryCast(fb, FuelFlowToLoadBaselineData)
               If (sfb IsNot Nothing) Then
                  _rtn = _rtn And sfb.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0052", _
                                              String.Format("Invalid data type specified for Fuel Flow-to-Load Baseline data."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
               End If
            Next

         Case TestTypeCodeType.FF2LTST
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0053", _
                                           String.Format("SpanScaleCode must be blank for a Fuel Flow-to-Load Test."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            Select Case Me.TestReasonCode
               Case TestReasonCodeType.Blank, TestReasonCodeType.INITIAL
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0054", _
                                              String.Format("Illegal TestReasonCode '{0}' used for a Fuel Flow-to-Load Test.", FirstEnumName(Me.TestReasonCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            Select Case Me.TestResultCode
               Case TestSummaryTestResultCodeType.Blank, TestSummaryTestResultCodeType.ABORTED, TestSummaryTestResultCodeType.PASSAPS
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0055", _
                                              String.Format("Illegal TestResultCode '{0}' used for a Fuel Flow-to-Load Test.", FirstEnumName(Me.TestResultCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            If (Me.GracePeriodIndicator <> IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0056", _
                                           String.Format("GracePeriodIndicator must be blank for a Fuel Flow-to-Load Test."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            For Each ft As Object In Me.Items
               Dim sft As FuelFlowToLoadTestData = TryCast(ft, FuelFlowToLoadTestData)
               If (sft IsNot Nothing) Then
                  _rtn = _rtn And sft.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0057", _
                                              String.Format("Invalid data type specified for Fuel Flow-to-Load Test data."), _
                                              Me.GetType.Name, errorDesc _
                                            )
                  _rtn = False
               End If
            Next

         ' The linearity rules are the reverse of most other types: span scale, reason and grace
         ' period must all be set. The listed result codes are rejected, and every other result is
         ' accepted.
         Case TestTypeCodeType.LINE
            Select Case Me.SpanScaleCode
               Case SpanScaleCodeType.Blank
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0058", _
                                              String.Format("SpanScaleCode must have a value for a Linearity."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            Select Case Me.TestReasonCode
               Case TestReasonCodeType.Blank
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0059", _
                                              String.Format("TestReasonCode must have a value for a Linearity."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            Select Case Me.TestResultCode
               Case TestSummaryTestResultCodeType.Blank, TestSummaryTestResultCodeType.EXC168H, TestSummaryTestResultCodeType.FEW168H, TestSummaryTestResultCodeType.INPROG
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0060", _
                                              String.Format("Illegal TestResultCode of '{0}' used for a Linearity.", FirstEnumName(Me.TestResultCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            Select Case Me.GracePeriodIndicator
               Case IndicatorType.Blank
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0061", _
                                              String.Format("GracePeriodIndicator must have a value for a Linearity."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            For Each l As Object In Me.Items
               Dim sll As LinearitySummaryData = TryCast(l, LinearitySummaryData)
               If (sll IsNot Nothing) Then
                  _rtn = _rtn And sll.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0062", _
                                              String.Format("Invalid data type specified for Fuel Flow-to-Load Test data."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
               End If
            Next

         ' Any test reason is allowed except Blank and DIAG. The result and grace period must be
         ' blank, and every item must be AppECorrelationTestSummaryData. The curve builder relies
         ' on that item type.
         Case TestTypeCodeType.APPE
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0063", _
                                           String.Format("SpanScaleCode must be blank for an Appendix E Test."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            Select Case Me.TestReasonCode
               Case TestReasonCodeType.Blank, TestReasonCodeType.DIAG
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0064", _
                                              String.Format("Illegal TestReasonCode '{0}' used for an Appendix E Test.", FirstEnumName(Me.TestReasonCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            If (Me.TestResultCode <> TestSummaryTestResultCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0065", _
                                           String.Format("Illegal TestResultCode '{0}' used for an Appendix E Test.", FirstEnumName(Me.TestResultCode)), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.GracePeriodIndicator <> IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0066", _
                                           String.Format("GracePeriodIndicator must be blank for an Appendix E Test."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            For Each a As Object In Me.Items
               Dim aa As AppECorrelationTestSummaryData = TryCast(a, AppECorrelationTestSummaryData)
               If (aa IsNot Nothing) Then
                  _rtn = _rtn And aa.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0067", _
                                              String.Format("Invalid data type specified for AppE Correlation Test data."), _
                                              Me.GetType.Name, errorDesc _
                                            )
                  _rtn = False
               End If
            Next

         ' RATA requires a blank span scale but a non-blank reason and grace period. Its result is
         ' checked against the same forbidden list as a linearity.
         Case TestTypeCodeType.RATA
            If (Me.SpanScaleCode <> SpanScaleCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0133", _
                                           String.Format("SpanScaleCode must be blank for RATAs."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            If (Me.TestReasonCode = TestReasonCodeType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0134", _
                                           String.Format("TestReasonCode must not be blank for a RATA."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            Select Case Me.TestResultCode
               Case TestSummaryTestResultCodeType.Blank, TestSummaryTestResultCodeType.EXC168H, TestSummaryTestResultCodeType.FEW168H, TestSummaryTestResultCodeType.INPROG
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0135", _
                                              String.Format("Illegegal TestResultCode of '{0}' used for RATA.", FirstEnumName(Me.TestResultCode)), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
            End Select

            If (Me.GracePeriodIndicator = IndicatorType.Blank) Then
               MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                           "BXQA-0136", _
                                           String.Format("GracePeriodIndicator must not be blank for a RATA."), _
                                           Me.GetType.Name, errorDesc _
                                          )
               _rtn = False
            End If

            For Each r As Object In Me.Items
               Dim ra As RATAData = TryCast(r, RATAData)
               If (ra IsNot Nothing) Then
                  _rtn = _rtn And ra.AreEnumValuesOK_(errorDesc)
               Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                              "BXQA-0137", _
                                              String.Format("Invalid data type specified for RATA data."), _
                                              Me.GetType.Name, errorDesc _
                                             )
                  _rtn = False
               End If
            Next

      End Select
      ' Runs for every test type, including ones with no Case above. The Nothing check is needed
      ' because the public setter can replace the list with Nothing.
      If (Me.TestQualificationData IsNot Nothing) Then
         For Each f As TestQualificationData In Me.TestQualificationData
            _rtn = _rtn And f.AreEnumValuesOK_(errorDesc)
         Next
      End If

      ' False means at least one message was raised by this object or by one of its child records.
      Return _rtn
   End Function

   '----------------------------------------------------------------------------------------------
   '                                            Tagging the Test Family Data
   '----------------------------------------------------------------------------------------------
   Private mobjTag As Object = Nothing
   ''' <summary>
   ''' Free slot for caller data. XmlIgnore keeps it out of the XML, so it is lost on any
   ''' serialization round trip.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property Tag() As Object
      Get
         Return Me.mobjTag
      End Get
      Set(ByVal value As Object)
         Me.mobjTag = value
      End Set
   End Property

   '----------------------------------------------------------------------------------------------
   '                                            Testing Summary Data for the Appendix E Test
   '----------------------------------------------------------------------------------------------
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property FirstDateInQuarter_() As Nullable(Of Date)
      Get
         ' Gives the first day of the quarter named by Year and Quarter, for example Year "2012"
         ' and Quarter "3" give 2012-07-01. It returns Nothing when either string is not an
         ' integer or the quarter is outside 1 to 4.
         Dim _year As Integer = 0
         Dim _qtr As Integer = 0
         If ((Integer.TryParse(Me.Year, _year) = False) OrElse _
            (Integer.TryParse(Me.Quarter, _qtr) = False) _
           ) _
         Then
            Return Nothing
         End If

         ' Without this check a quarter such as 5 would reach the final Return Nothing anyway.
         ' Checking here makes the rule explicit before the mapping.
         If ((_qtr < 1) OrElse (_qtr > 4)) Then Return Nothing

         Select Case _qtr
            Case 1
               Return New Date(_year, 1, 1)
            Case 2
               Return New Date(_year, 4, 1)
            Case 3
               Return New Date(_year, 7, 1)
            Case 4
               Return New Date(_year, 10, 1)
         End Select

         ' Only reachable if the range check above changes, because each value from 1 to 4 has its
         ' own Case.
         Return Nothing
      End Get
      Set(ByVal value As Nullable(Of Date))
         ' Only the year and month of the value are kept. Any date in a quarter sets the same
         ' strings, for example 2012-08-20 gives Year "2012" and Quarter "3". Nothing clears both
         ' strings to empty, after which the getter returns Nothing.
         If (value.HasValue) Then
            If ((value.Value.Year < 1940) OrElse (value.Value.Year > 2050)) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                           "BXQA-0068", _
                                           String.Format("Year {0} as a test summary year is not between 1940 and 2050", value.Value.Year) _
                                          )

               ' The message is raised before the exception. Because this comes before any
               ' assignment, Year and Quarter keep their previous values when it is thrown.
               Throw New ArgumentOutOfRangeException()
            End If

            ' Written without padding, for example "2012". The getter parses it back with
            ' Integer.TryParse.
            Me.Year = value.Value.Year.ToString()

            Select Case value.Value.Month
               Case 1, 2, 3
                  Me.Quarter = "1"
               Case 4, 5, 6
                  Me.Quarter = "2"
               Case 7, 8, 9
                  Me.Quarter = "3"
               Case 10, 11, 12
                  Me.Quarter = "4"
            End Select
         Else
            ' Empty strings fail Integer.TryParse, so the getter returns Nothing afterwards.
            Me.Year = ""
            Me.Quarter = ""
         End If
      End Set
   End Property

   ''' <summary>
   ''' Combines BeginDate, BeginHour and BeginMinute into one date. It is Nothing if any part fails
   ''' to parse, if the hour is outside 0 to 23, or if the minute is outside 0 to 59.
   ''' AECurveFunctions uses this as its test date.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property BeginDateTime_() As Nullable(Of Date)
      Get
         Dim _bdt As Date = Date.MinValue
         Dim _h As Integer = 0
         Dim _m As Integer = 0
         ' Date.TryParse uses the current culture's date rules. The ISO form written by the setter
         ' parses either way, but other text may not.
         If ((Date.TryParse(Me.BeginDate, _bdt) = False) OrElse _
            (Integer.TryParse(Me.BeginHour, _h) = False) OrElse _
            (Integer.TryParse(Me.BeginMinute, _m) = False) _
           ) _
         Then
            Return Nothing
         End If

         ' Example: "2012-03-04", "7" and "5" give 2012-03-04 07:05. An hour of "24" gives Nothing
         ' rather than rolling over into the next day.
         If ((_h < 0) OrElse (_h > 23) OrElse (_m < 0) OrElse (_m > 59)) Then Return Nothing
         Return _bdt.AddHours(_h).AddMinutes(_m)
      End Get
      Set(ByVal value As Nullable(Of Date))
         If (value.HasValue) Then
            ' The date is written as zero-padded year-month-day, for example 2012-03-04. Hour and
            ' minute are written below without padding, for example "7" and "5".
            Me.BeginDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
            ' Seconds and smaller parts of the value are dropped, so reading the property back
            ' gives the time truncated to the minute.
            Me.BeginHour = value.Value.Hour.ToString()
            Me.BeginMinute = value.Value.Minute.ToString()
         Else
            Me.BeginDate = ""
            Me.BeginHour = ""
            Me.BeginMinute = ""
         End If
      End Set
   End Property
   ''' <summary>
   ''' Needs only the begin date and hour. BeginMinute is ignored when reading, so a record with a
   ''' minute set still reads back at the whole hour.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property BeginDateHour_() As Nullable(Of Date)
      Get
         Dim _bdt As Date = Date.MinValue
         Dim _h As Integer = 0
         If ((Date.TryParse(Me.BeginDate, _bdt) = False) OrElse _
             (Integer.TryParse(Me.BeginHour, _h) = False) _
            ) _
         Then
            Return Nothing
         End If

         If ((_h < 0) OrElse (_h > 23)) Then Return Nothing
         Return _bdt.AddHours(_h)
      End Get
      Set(ByVal value As Nullable(Of Date))
         If (value.HasValue) Then
            Me.BeginDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
            Me.BeginHour = value.Value.Hour.ToString()
            ' Writing through this property clears the minute. After that, BeginDateTime_ returns
            ' Nothing, because an empty minute fails Integer.TryParse.
            Me.BeginMinute = ""
         Else
            Me.BeginDate = ""
            Me.BeginHour = ""
            Me.BeginMinute = ""
         End If
      End Set
   End Property

   ''' <summary>
   ''' Mirrors BeginDateTime_ for the end fields, with the same parsing rules, 0 to 23 hour and 0 to
   ''' 59 minute limits, and Nothing on any failure.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property EndDateTime_() As Nullable(Of Date)
      Get
         Dim _edt As Date = Date.MinValue
         Dim _h As Integer = 0
         Dim _m As Integer = 0
         If ((Date.TryParse(Me.EndDate, _edt) = False) OrElse _
            (Integer.TryParse(Me.EndHour, _h) = False) OrElse _
            (Integer.TryParse(Me.EndMinute, _m) = False) _
           ) _
         Then
            Return Nothing
         End If

         If ((_h < 0) OrElse (_h > 23) OrElse (_m < 0) OrElse (_m > 59)) Then Return Nothing
         Return _edt.AddHours(_h).AddMinutes(_m)
      End Get
      Set(ByVal value As Nullable(Of Date))
         If (value.HasValue) Then
            Me.EndDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
            Me.EndHour = value.Value.Hour.ToString()
            Me.EndMinute = value.Value.Minute.ToString()
         Else
            Me.EndDate = ""
            Me.EndHour = ""
            Me.EndMinute = ""
         End If
      End Set
   End Property
   ''' <summary>
   ''' Mirrors BeginDateHour_ for the end fields. EndMinute is ignored when reading.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnore()> _
   Public Property EndDateHour_() As Nullable(Of Date)
      Get
         Dim _edt As Date = Date.MinValue
         Dim _h As Integer = 0
         If ((Date.TryParse(Me.EndDate, _edt) = False) OrElse _
             (Integer.TryParse(Me.EndHour, _h) = False) _
            ) _
         Then
            Return Nothing
         End If

         If ((_h < 0) OrElse (_h > 23)) Then Return Nothing
         Return _edt.AddHours(_h)
      End Get
      Set(ByVal value As Nullable(Of Date))
         If (value.HasValue) Then
            Me.EndDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
            Me.EndHour = value.Value.Hour.ToString()
            ' As with the begin fields, setting by hour empties the minute string. EndDateTime_
            ' then reads as Nothing until a minute is written again.
            Me.EndMinute = ""
         Else
            Me.EndDate = ""
            Me.EndHour = ""
            Me.EndMinute = ""
         End If
      End Set
   End Property

End Class
End Namespace
