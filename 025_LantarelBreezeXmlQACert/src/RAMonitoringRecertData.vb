' Defines XML-serializable records for quality-assurance test data: RATA run rows,
' transmitter/transducer accuracy levels, unit default test groups with their list of runs, and
' RATA traverse point readings. The serialized members hold values as strings, nullable dates or
' enums, so the XmlSerializer writes them back the way they were read. On the run and traverse
' types, properties marked XmlIgnore and ending in an underscore parse those strings into Decimal,
' Date or TimeSpan values. Their setters range-check and format the values back into the strings.
' Parsing is lenient, so empty or malformed text reads as Nothing rather than raising.
' AreEnumValuesOK_ on the run and traverse types checks enum fields after loading and reports each
' problem through MessageRaising before returning False; the run type also validates its
' FlowRATARunData child.
Imports System.Xml.Serialization
Imports Lantarel.Common.General
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert

#Region " RAMonitoringRecertData "

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
	System.SerializableAttribute(),  _
	System.Diagnostics.DebuggerStepThroughAttribute(),  _
	System.ComponentModel.DesignerCategoryAttribute("code"),  _
	System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
	System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
	Public Class RATARunData

#Region " Properties "

		''' <summary>
		''' RunNumber is the only numeric field in this class held as a native Decimal; the other
		''' numeric values stay as strings and are parsed on demand by the underscore properties
		''' further down.
		''' </summary>
		Private runNumberField As Decimal

		''' <summary>
		''' BeginDate and EndDate are serialized with the XSD date type, so only the calendar day
		''' travels in XML; the hour and minute live in separate string fields and are joined by
		''' BeginDateTime_ and EndDateTime_.
		''' </summary>
		Private beginDateField As Nullable(Of Date)

		''' <summary>
		''' Hour and minute are strings rather than integers, so empty or missing values survive a
		''' round trip; the DateTime properties parse them with Integer.TryParse and treat failure
		''' as no time at all.
		''' </summary>
		Private beginHourField As String

		Private beginMinuteField As String

		Private endDateField As Nullable(Of Date)

		Private endHourField As String

		Private endMinuteField As String

		''' <summary>
		''' CEM value, reference value and gross unit load are kept as text and read through
		''' CemValue_, RATAReferenceValue_ and GrossUnitLoad_ using the invariant culture.
		''' </summary>
		Private cEMValueField As String

		Private rATAReferenceValueField As String

		Private grossUnitLoadField As String

		''' <summary>
		''' AreEnumValuesOK_ checks this field and rejects both a value with no matching enum member
		''' and the Blank member.
		''' </summary>
		Private runStatusCodeField As RunStatusCodeType

		''' <summary>
		''' Optional child; when present, its own AreEnumValuesOK_ result is combined into this
		''' object's result.
		''' </summary>
		Private flowRATARunDataField As FlowRATARunData

		''' <remarks/>
		Public Property RunNumber() As Decimal
			Get
				Return Me.runNumberField
			End Get
			Set(ByVal value As Decimal)
				Me.runNumberField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true)> _
		Public Property BeginDate() As Nullable(Of Date)
			Get
				Return Me.beginDateField
			End Get
			Set(ByVal value As Nullable(Of Date))
				Me.beginDateField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)> _
		Public Property BeginHour() As String
			Get
				' Returned unparsed, so a value such as "7" and one such as " 07" both give hour 7
				' in BeginDateTime_, while "" or Nothing make that property Nothing.
				Return Me.beginHourField
			End Get
			Set(ByVal value As String)
				Me.beginHourField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)> _
		Public Property BeginMinute() As String
			Get
				Return Me.beginMinuteField
			End Get
			Set(ByVal value As String)
				Me.beginMinuteField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true)> _
		Public Property EndDate() As Nullable(Of Date)
			Get
				Return Me.endDateField
			End Get
			Set(ByVal value As Nullable(Of Date))
				Me.endDateField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)> _
		Public Property EndHour() As String
			Get
				Return Me.endHourField
			End Get
			Set(ByVal value As String)
				Me.endHourField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)> _
		Public Property EndMinute() As String
			Get
				Return Me.endMinuteField
			End Get
			Set(ByVal value As String)
				Me.endMinuteField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
		Public Property CEMValue() As String
			Get
				' Holds the text exactly as read from XML; CemValue_ returns Nothing for it when
				' it is empty or not a number under NumberStyles.Number.
				Return Me.cEMValueField
			End Get
			Set(ByVal value As String)
				Me.cEMValueField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
		Public Property RATAReferenceValue() As String
			Get
				Return Me.rATAReferenceValueField
			End Get
			Set(ByVal value As String)
				Me.rATAReferenceValueField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
		Public Property GrossUnitLoad() As String
			Get
				Return Me.grossUnitLoadField
			End Get
			Set(ByVal value As String)
				Me.grossUnitLoadField = value
			End Set
		End Property

		''' <remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
		Public Property RunStatusCode() As RunStatusCodeType
			Get
				Return Me.runStatusCodeField
			End Get
			Set(ByVal value As RunStatusCodeType)
				Me.runStatusCodeField = value
			End Set
		End Property

		''' <remarks/>
		Public Property FlowRATARunData() As FlowRATARunData
			Get
				Return Me.flowRATARunDataField
			End Get
			Set(ByVal value As FlowRATARunData)
				Me.flowRATARunDataField = value
			End Set
		End Property

#End Region

#Region " IsValid() "
		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Verify that enum property values are in fact convertible to their respective 
		''' enum types--i.e., that when read from xml, their values fall within the range 
		''' of values allowed by the currently-deployed enum classes.  Also, test for an 
		''' explicit blank (non-defined) value.  Blank codes are not allowed by many 
		''' Breeze Acid Rain screens.
		''' </summary>
		'''--------------------------------------------------------------------------------
		Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

			' Starts True and is only ever cleared, so every check runs and raises its own message
			' instead of stopping at the first failure.
			Dim result As Boolean = True

			' IsDefined catches integer values with no matching member, which can arise from a
			' cast or a numeric assignment; the message shows the offending value through
			' FirstEnumName.
			If (Not System.Enum.IsDefined(GetType(RunStatusCodeType), Me.RunStatusCode)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0096", _
				  String.Format("RunStatusCode has illegal value '{0}'.", FirstEnumName(Me.RunStatusCode)), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			' Blank is tested separately because it is a declared member and therefore passes the
			' IsDefined test above.
			If (Me.RunStatusCode = RunStatusCodeType.Blank) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0097", _
					String.Format("RunStatusCode cannot be blank."), MyClass.GetType.Name, errorDesc)
				result = False
			End If

			' VB And does not short-circuit, so the child's checks and messages run even when this
			' object has already failed; a Nothing child is skipped and counts as valid.
			If Me.FlowRATARunData IsNot Nothing Then
				result = result And Me.FlowRATARunData.AreEnumValuesOK_(errorDesc)
			End If

			Return result

		End Function
#End Region

#Region " DateTime Properties "

		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Begin date and run begin date
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public Property BeginDateTime_() As Nullable(Of Date)
			Get
				' The result stays Nothing unless both time parts parse and fall in range.
				Dim result As Nullable(Of Date)
				Dim day As Date
				Dim hour As Integer = 0
				Dim minute As Integer = 0
				' The hours and minutes below are added to the day as stored; the setter stores
				' only the date part, so normally they start from midnight.
				If Me.BeginDate.HasValue Then
					day = Me.BeginDate.GetValueOrDefault
				Else
					' With no BeginDate there is no day to place the hour and minute on, so the
					' value is Nothing.
					Return Nothing
				End If
				' Integer.TryParse uses the current culture and allows surrounding whitespace and
				' a sign; a Nothing or empty hour or minute fails and yields Nothing rather than
				' midnight.
				If (Not Integer.TryParse(Me.BeginHour, hour)) OrElse _
				   (Not Integer.TryParse(Me.BeginMinute, minute)) Then
					result = Nothing
				ElseIf (hour < 0) OrElse (hour > 23) OrElse (minute < 0) OrElse (minute > 59) Then
					' Out-of-range parts give Nothing instead of rolling over; hour "24" or minute
					' "60" would otherwise spill into the next day or hour through AddHours and
					' AddMinutes.
					result = Nothing
				Else
					' Example: a day at midnight with hour "14" and minute "5" gives that day at
					' 14:05.
					result = day.AddHours(hour).AddMinutes(minute)
				End If
				Return result
			End Get
			Set(ByVal value As Nullable(Of Date))
				' The setter splits the value across three serialized fields and drops seconds and
				' fractions, so setting 14:05:37 and reading back gives 14:05:00.
				If value.HasValue Then
					Me.BeginDate = value.Value.Date
					' Hour and minute are written without zero padding, so nine o'clock becomes
					' "9".
					Me.BeginHour = value.Value.Hour.ToString()
					Me.BeginMinute = value.Value.Minute.ToString()
				Else
					' Clearing stores empty strings rather than Nothing, so the serializer writes
					' empty hour and minute elements instead of nil ones.
					Me.BeginDate = Nothing
					Me.BeginHour = ""
					Me.BeginMinute = ""
				End If
			End Set
		End Property

		'''--------------------------------------------------------------------------------
		''' <summary>
		''' End date and run end date
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public Property EndDateTime_() As Nullable(Of Date)
			Get
				' Mirrors BeginDateTime_ for the end fields: it returns Nothing when EndDate is
				' missing, when either part fails Integer.TryParse, or when the hour is outside
				' 0–23 or the minute outside 0–59.
				Dim result As Nullable(Of Date)
				Dim day As Date
				Dim hour As Integer = 0
				Dim minute As Integer = 0
				If Me.EndDate.HasValue Then
					day = Me.EndDate.GetValueOrDefault
				Else
					' As in BeginDateTime_, a missing EndDate gives Nothing whatever the hour and
					' minute hold.
					Return Nothing
				End If
				If (Not Integer.TryParse(Me.EndHour, hour)) OrElse _
				   (Not Integer.TryParse(Me.EndMinute, minute)) Then
					result = Nothing
				ElseIf (hour < 0) OrElse (hour > 23) OrElse (minute < 0) OrElse (minute > 59) Then
					result = Nothing
				Else
					' As with the begin time, hour "23" and minute "59" give the last minute of
					' EndDate.
					result = day.AddHours(hour).AddMinutes(minute)
				End If
				Return result
			End Get
			Set(ByVal value As Nullable(Of Date))
				' Same split as the begin setter: EndDate takes the date part, the end hour and
				' minute become unpadded strings, and seconds are lost.
				If value.HasValue Then
					Me.EndDate = value.Value.Date
					Me.EndHour = value.Value.Hour.ToString()
					Me.EndMinute = value.Value.Minute.ToString()
				Else
					Me.EndDate = Nothing
					Me.EndHour = ""
					Me.EndMinute = ""
				End If
			End Set
		End Property

#End Region

#Region " RunDuration "
		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Returns a sensible value for the run duration as a TimeSpan
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public ReadOnly Property RunDuration() As Nullable(Of TimeSpan)
			Get
				' Nothing unless both the begin and the end resolve to full date-times.
				Dim result As Nullable(Of TimeSpan)

				' Each read of EndDateTime_ and BeginDateTime_ parses the underlying strings
				' again; nothing is cached between calls.
				If Me.EndDateTime_.HasValue Then

					If Me.BeginDateTime_.HasValue Then

						Dim end_ As Date = Me.EndDateTime_.Value
						Dim duration As TimeSpan = end_.Subtract(Me.BeginDateTime_.Value)
						' One minute is added, so both the begin and end minutes count: 10:00 to
						' 10:20 gives 21 minutes, and equal begin and end give 1 minute. An end
						' one minute before the begin gives zero, and earlier ends give a negative
						' span.
						result = duration.Add(New TimeSpan(0, 1, 0))
						Return result

					End If

				End If

				' Reached when either the begin or the end time is missing or unparseable.
				result = Nothing
				Return result

			End Get
		End Property
#End Region

#Region " Cem Values "

		'''--------------------------------------------------------------------------------
		''' <summary>
		''' CEM = IAC, LAC(a) = RATA Reference Value(b)
		''' Difference(c) = LAC - CEM
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public Property CemValue_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)
				Dim value As Decimal

				' NumberStyles.Number with the invariant culture accepts a sign, a period as
				' decimal point and commas as group separators, but no exponent or currency
				' symbol; "1,234.5" reads as 1234.5, while "1.2E3" or "" give Nothing.
				If Decimal.TryParse(Me.CEMValue, NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
					result = value
				Else
					result = Nothing
				End If

				Return result
			End Get
			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					' Written with the invariant culture's number format, which is the culture
					' Decimal.TryParse uses when reading it back.
					Me.CEMValue = String.Format(CultureInfo.InvariantCulture, "{0}", value.Value)
				Else
					' Clearing writes an empty string, not Nothing, so CEMValue is still
					' serialized, as an empty element, and reading it back yields Nothing.
					Me.CEMValue = ""
				End If
			End Set
		End Property

		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Returns a value represents the Method run Reference Value.
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public Property RATAReferenceValue_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)
				Dim value As Decimal

				' Parsed the same way as CemValue_, so both inputs to Difference_ follow one
				' number format.
				If Decimal.TryParse(Me.RATAReferenceValue, NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
					result = value
				Else
					result = Nothing
				End If

				Return result
			End Get
			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					' This setter does no rounding and no range check; a decimal keeps its own
					' scale, so 12.50 is stored as "12.50".
					Me.RATAReferenceValue = String.Format(CultureInfo.InvariantCulture, "{0}", value.Value)
				Else
					Me.RATAReferenceValue = ""
				End If
			End Set
		End Property

		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Returns a value that represents the Method Difference.
		''' </summary>
		'''--------------------------------------------------------------------------------
		<XmlIgnore()> _
		Public ReadOnly Property Difference_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				' Both values are parsed again from their strings on every read.
				Dim mtRunRefVal As Nullable(Of Decimal) = Me.RATAReferenceValue_
				Dim mtRunCemVal As Nullable(Of Decimal) = Me.CemValue_

				' If either side is missing or unparseable, the result is Nothing rather than
				' treating that side as zero.
				If mtRunRefVal.HasValue AndAlso mtRunCemVal.HasValue Then
					' Reference minus CEM: a reference of "105.2" and a CEM value of "100.0" give
					' 5.2, and a CEM value above the reference gives a negative difference.
					result = mtRunRefVal.GetValueOrDefault() - mtRunCemVal.GetValueOrDefault
				Else
					result = Nothing
				End If

				Return result

			End Get
		End Property

#End Region

#Region " Gross Unit Load "

		''' <summary>
		''' Returns a value for the Gross Unit Load for the run.
		''' </summary>
		<XmlIgnore()> _
		Public Property GrossUnitLoad_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)
				Dim mtLoadVal As Decimal

				' Same lenient parse as the CEM value, so an empty or malformed load reads as
				' Nothing.
				If Decimal.TryParse(Me.GrossUnitLoad, NumberStyles.Number, CultureInfo.InvariantCulture, mtLoadVal) Then
					result = mtLoadVal
				Else
					result = Nothing
				End If

				Return result

			End Get
			Set(ByVal value As Nullable(Of Decimal))
				' The bounds are inclusive and are checked against the unrounded input, before the
				' F0 formatting below.
				Const minVal As Decimal = 0D
				Const maxVal As Decimal = 999999D
				If value.HasValue Then
					' An out-of-range value raises a Critical message and then throws a
					' parameterless ArgumentOutOfRangeException, leaving the stored GrossUnitLoad
					' unchanged; the value and limits appear only in the raised message.
					If (value.Value < minVal) OrElse (value.Value > maxVal) Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0098", _
						  String.Format("Bias adjustment factor {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						' F0 rounds to a whole number, so 1234.6 is stored as "1235". Because the
						' range test runs first, 999999.4 passes and is stored as "999999", while
						' -0.4 is rejected even though it would round to zero.
						Me.GrossUnitLoad = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
					End If
				Else
					' An empty string is stored, so the getter then returns Nothing.
					Me.GrossUnitLoad = ""
				End If
			End Set
		End Property

#End Region

	End Class

#End Region

#Region " TransmitterTransducerData "

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
	 System.SerializableAttribute(), _
	 System.Diagnostics.DebuggerStepThroughAttribute(), _
	 System.ComponentModel.DesignerCategoryAttribute("code"), _
	 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
	 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
	Public Class TransmitterTransducerData

#Region " Properties "
		''' <summary>
		''' Each accuracy level pairs a free-text value with a spec code. This class does no
		''' parsing, range or enum checks, so the values pass through serialization as they are.
		''' </summary>
		Private lowLevelAccuracyField As String

		''' <summary>
		''' The spec codes are non-nullable enums marked IsNullable False, so each one is always
		''' written; an unset code holds the enum's zero value.
		''' </summary>
		Private lowLevelAccuracySpecCodeField As AccuracyMethodType

		Private midLevelAccuracyField As String

		Private midLevelAccuracySpecCodeField As AccuracyMethodType

		Private highLevelAccuracyField As String

		Private highLevelAccuracySpecCodeField As AccuracyMethodType

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property LowLevelAccuracy() As String
			Get
				Return Me.lowLevelAccuracyField
			End Get
			Set(ByVal value As String)
				Me.lowLevelAccuracyField = value
			End Set
		End Property

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property LowLevelAccuracySpecCode() As AccuracyMethodType
			Get
				Return Me.lowLevelAccuracySpecCodeField
			End Get
			Set(ByVal value As AccuracyMethodType)
				Me.lowLevelAccuracySpecCodeField = value
			End Set
		End Property

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property MidLevelAccuracy() As String
			Get
				Return Me.midLevelAccuracyField
			End Get
			Set(ByVal value As String)
				Me.midLevelAccuracyField = value
			End Set
		End Property

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property MidLevelAccuracySpecCode() As AccuracyMethodType
			Get
				Return Me.midLevelAccuracySpecCodeField
			End Get
			Set(ByVal value As AccuracyMethodType)
				Me.midLevelAccuracySpecCodeField = value
			End Set
		End Property

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property HighLevelAccuracy() As String
			Get
				Return Me.highLevelAccuracyField
			End Get
			Set(ByVal value As String)
				Me.highLevelAccuracyField = value
			End Set
		End Property

		'''<remarks/>
		<XmlElement(IsNullable:=False)> _
		Public Property HighLevelAccuracySpecCode() As AccuracyMethodType
			Get
				Return Me.highLevelAccuracySpecCodeField
			End Get
			Set(ByVal value As AccuracyMethodType)
				Me.highLevelAccuracySpecCodeField = value
			End Set
		End Property
#End Region

	End Class

#End Region

#Region " UnitDefaultTestData "

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
	System.SerializableAttribute(), _
	System.Diagnostics.DebuggerStepThroughAttribute(), _
	System.ComponentModel.DesignerCategoryAttribute("code"), _
	System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
	System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
	Public Class UnitDefaultTestData

#Region " Properties "

		''' <summary>
		''' FuelCode is the only nullable enum in this class; with IsNullable True, an unset code is
		''' written as an xsi:nil element instead of being left out.
		''' </summary>
		Private fuelCodeField As Nullable(Of UnitDefaultTestFuelCodeType)

		''' <summary>
		''' Numeric and ID values stay as strings, and this class offers no parsed views or
		''' validation for them.
		''' </summary>
		Private nOxDefaultRateField As String

		''' <summary>
		''' Non-nullable, so it is always serialized and holds the enum's zero value until set.
		''' </summary>
		Private operatingConditionCodeField As UnitDefaultTestOperatingConditionCodeType

		Private groupIDField As String

		Private numberOfUnitsInGroupField As String

		Private numberOfTestsForGroupField As String

		''' <summary>
		''' Created empty at construction so run rows can be added without a null check; the setter
		''' can still replace the list, including with Nothing.
		''' </summary>
		Private unitDefaultTestRunDataField As System.Collections.Generic.List(Of UnitDefaultTestRunData) = New System.Collections.Generic.List(Of UnitDefaultTestRunData)

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
		Public Property FuelCode() As Nullable(Of UnitDefaultTestFuelCodeType)
			Get
				Return Me.fuelCodeField
			End Get
			Set(ByVal value As Nullable(Of UnitDefaultTestFuelCodeType))
				Me.fuelCodeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property NOxDefaultRate() As String
			Get
				Return Me.nOxDefaultRateField
			End Get
			Set(ByVal value As String)
				Me.nOxDefaultRateField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property OperatingConditionCode() As UnitDefaultTestOperatingConditionCodeType
			Get
				Return Me.operatingConditionCodeField
			End Get
			Set(ByVal value As UnitDefaultTestOperatingConditionCodeType)
				Me.operatingConditionCodeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property GroupID() As String
			Get
				Return Me.groupIDField
			End Get
			Set(ByVal value As String)
				Me.groupIDField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property NumberOfUnitsInGroup() As String
			Get
				Return Me.numberOfUnitsInGroupField
			End Get
			Set(ByVal value As String)
				Me.numberOfUnitsInGroupField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property NumberOfTestsForGroup() As String
			Get
				Return Me.numberOfTestsForGroupField
			End Get
			Set(ByVal value As String)
				Me.numberOfTestsForGroupField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("UnitDefaultTestRunData")> _
		Public Property UnitDefaultTestRunData() As System.Collections.Generic.List(Of UnitDefaultTestRunData)
			Get
				' The XmlElement name on this list makes each run row a repeated
				' UnitDefaultTestRunData element directly inside this element, with no wrapping
				' list element.
				Return Me.unitDefaultTestRunDataField
			End Get
			Set(ByVal value As System.Collections.Generic.List(Of UnitDefaultTestRunData))
				Me.unitDefaultTestRunDataField = value
			End Set
		End Property

#End Region

	End Class

#End Region

#Region " RATATraverseData "
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),
	System.SerializableAttribute(),
	System.Diagnostics.DebuggerStepThroughAttribute(),
	System.ComponentModel.DesignerCategoryAttribute("code"),
	System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
	System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class RATATraverseData

#Region " Properties "

		''' <summary>
		''' Traverse point readings are kept as XML strings, and the typed views below parse them on
		''' read and range-check and round them on write.
		''' </summary>
		Private probeIDField As String

		''' <summary>
		''' AreEnumValuesOK_ checks all three enum fields for definedness, and checks the probe type
		''' and pressure measure codes for Blank as well.
		''' </summary>
		Private probeTypeCodeField As ProbeTypeCodeType

		Private pressureMeasureCodeField As PressureMeasureCodeType

		''' <summary>
		''' MethodTraversePointID has no XmlElement attribute and no typed view; it is written under
		''' its own name and left out when Nothing.
		''' </summary>
		Private methodTraversePointIDField As String

		Private velocityCalibrationCoefficientField As String

		''' <summary>
		''' Stored as text; LastProbeDate_ reads it with Date.TryParse and writes it in
		''' year-month-day form.
		''' </summary>
		Private lastProbeDateField As String

		Private avgVelDiffPressureField As String

		Private avgSquareVelDiffPressureField As String

		Private tStackTemperatureField As String

		''' <summary>
		''' PointUsedIndicator gets no Blank check; only IsDefined is applied to it.
		''' </summary>
		Private pointUsedIndicatorField As IndicatorType

		Private numberWallEffectsPointsField As String

		Private yawAngleField As String

		Private pitchAngleField As String

		Private calculatedVelocityField As String

		Private replacementVelocityField As String

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property ProbeID() As String
			Get
				Return Me.probeIDField
			End Get
			Set(ByVal value As String)
				Me.probeIDField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property ProbeTypeCode() As ProbeTypeCodeType
			Get
				Return Me.probeTypeCodeField
			End Get
			Set(ByVal value As ProbeTypeCodeType)
				Me.probeTypeCodeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property PressureMeasureCode() As PressureMeasureCodeType
			Get
				Return Me.pressureMeasureCodeField
			End Get
			Set(ByVal value As PressureMeasureCodeType)
				Me.pressureMeasureCodeField = value
			End Set
		End Property

		'''<remarks/>
		Public Property MethodTraversePointID() As String
			Get
				Return Me.methodTraversePointIDField
			End Get
			Set(ByVal value As String)
				Me.methodTraversePointIDField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property VelocityCalibrationCoefficient() As String
			Get
				Return Me.velocityCalibrationCoefficientField
			End Get
			Set(ByVal value As String)
				Me.velocityCalibrationCoefficientField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property LastProbeDate() As String
			Get
				Return Me.lastProbeDateField
			End Get
			Set(ByVal value As String)
				Me.lastProbeDateField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property AvgVelDiffPressure() As String
			Get
				Return Me.avgVelDiffPressureField
			End Get
			Set(ByVal value As String)
				Me.avgVelDiffPressureField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property AvgSquareVelDiffPressure() As String
			Get
				Return Me.avgSquareVelDiffPressureField
			End Get
			Set(ByVal value As String)
				Me.avgSquareVelDiffPressureField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property TStackTemperature() As String
			Get
				Return Me.tStackTemperatureField
			End Get
			Set(ByVal value As String)
				Me.tStackTemperatureField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property PointUsedIndicator() As IndicatorType
			Get
				Return Me.pointUsedIndicatorField
			End Get
			Set(ByVal value As IndicatorType)
				Me.pointUsedIndicatorField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property NumberWallEffectsPoints() As String
			Get
				Return Me.numberWallEffectsPointsField
			End Get
			Set(ByVal value As String)
				Me.numberWallEffectsPointsField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property YawAngle() As String
			Get
				Return Me.yawAngleField
			End Get
			Set(ByVal value As String)
				Me.yawAngleField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property PitchAngle() As String
			Get
				Return Me.pitchAngleField
			End Get
			Set(ByVal value As String)
				Me.pitchAngleField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property CalculatedVelocity() As String
			Get
				Return Me.calculatedVelocityField
			End Get
			Set(ByVal value As String)
				Me.calculatedVelocityField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
		Public Property ReplacementVelocity() As String
			Get
				Return Me.replacementVelocityField
			End Get
			Set(ByVal value As String)
				Me.replacementVelocityField = value
			End Set
		End Property
#End Region

#Region " IsValid() "
		'''--------------------------------------------------------------------------------
		''' <summary>
		''' Verify that enum property values are in fact convertible to their respective 
		''' enum types--i.e., that when read from xml, their values fall within the range 
		''' of values allowed by the currently-deployed enum classes.  Also, test for an 
		''' explicit blank (non-defined) value.  Blank codes are not allowed by many 
		''' Breeze Acid Rain screens.
		''' </summary>
		'''--------------------------------------------------------------------------------
		Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

			' As in RATARunData, every check runs and adds its own message; this class has no
			' child object to validate.
			Dim result As Boolean = True

			' Each of the three IsDefined checks raises its own message code, so one call can
			' report all three fields.
			If (Not System.Enum.IsDefined(GetType(ProbeTypeCodeType), Me.ProbeTypeCode)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0118", _
				  String.Format("ProbleTypeCode has illegal value '{0}'.", FirstEnumName(Me.ProbeTypeCode)), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			If (Not System.Enum.IsDefined(GetType(PressureMeasureCodeType), Me.PressureMeasureCode)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0119", _
				  String.Format("PressureMeasureCode has illegal value '{0}'.", FirstEnumName(Me.PressureMeasureCode)), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			If (Not System.Enum.IsDefined(GetType(IndicatorType), Me.PointUsedIndicator)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0120", _
				  String.Format("IndicatorType has illegal value '{0}'.", FirstEnumName(Me.PointUsedIndicator)), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			' The Blank checks come after the definedness checks; a Blank code passes IsDefined,
			' so only these checks catch it.
			If (Me.ProbeTypeCode = ProbeTypeCodeType.Blank) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0121", _
					String.Format("ProbeTypeCode cannot be blank."), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			If (Me.PressureMeasureCode = PressureMeasureCodeType.Blank) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0122", _
					String.Format("PressureMeasureCode cannot be blank."), MyClass.GetType.Name, errorDesc)
				result = False
			End If
			' True only when no enum check above failed.
			Return result

		End Function
#End Region

#Region " DateTime Properties "
		''' <summary>
		''' Typed view over the velocity calibration coefficient; the getter parses with
		''' NumberStyles.Number and the invariant culture, and returns Nothing for empty or
		''' malformed text.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property VelocityCalibrationCoefficient_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.VelocityCalibrationCoefficient, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					' The bounds are Doubles, so the decimal is converted to Double for the
					' comparison; the limits are inclusive, and 99.999 itself is accepted.
					Dim minVal As Double = -99.999
					Dim maxVal As Double = 99.999

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0123", _
						  String.Format("Bias adjustment factor {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						' Throws after raising the Critical message, without touching the stored
						' text.
						Throw New ArgumentOutOfRangeException()
					Else
						' F3 rounds to three decimals after the range test: 0.9876 is stored as
						' "0.988", and 99.9994 passes and is stored as "99.999".
						Me.VelocityCalibrationCoefficient = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
					End If
				Else
					Me.VelocityCalibrationCoefficient = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Date.TryParse uses the current culture, so text in some other layout can read as
		''' Nothing; text written by the setter is in year-month-day form.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property LastProbeDate_() As Nullable(Of Date)
			Get
				Dim result As Nullable(Of Date)

				Dim dt As Date
				If Date.TryParse(Me.LastProbeDate, dt) Then
					result = dt
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Date))
				If value.HasValue Then
					' Writes a four-digit year and a two-digit month and day, joined by hyphens,
					' and drops any time of day; reading it back gives that date at midnight.
					Me.LastProbeDate = String.Format("{0:0000}-{1:00}-{2:00}", _
					  value.Value.Year, value.Value.Month, value.Value.Day)

				Else
					' Clearing stores an empty string, which the getter reads as Nothing.
					Me.LastProbeDate = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Average velocity differential pressure uses the same parse, the same inclusive ±99.999
		''' range and the same three-decimal formatting as the calibration coefficient, under its
		''' own message code.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property AvgVelDiffPressure_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.AvgVelDiffPressure, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -99.999
					Dim maxVal As Double = 99.999

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0124", _
						  String.Format("Average velocity differential pressure {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						' As in the other setters here, the exception follows the message and the
						' stored text is left unchanged.
						Throw New ArgumentOutOfRangeException()
					Else
						Me.AvgVelDiffPressure = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
					End If
				Else
					Me.AvgVelDiffPressure = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Average square differential pressure follows the same pattern: an inclusive ±99.999
		''' range and rounding to three decimals, so -1.23456 is stored as "-1.235".
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property AvgSquareVelDiffPressure_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.AvgSquareVelDiffPressure, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -99.999
					Dim maxVal As Double = 99.999

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0125", _
						  String.Format("Average square velocity differential pressure {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						Me.AvgSquareVelDiffPressure = String.Format(CultureInfo.InvariantCulture, "{0:F3}", value.Value)
					End If
				Else
					Me.AvgSquareVelDiffPressure = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Stack temperature has an inclusive ±9999.9 range and is written with one decimal place,
		''' so 312.46 is stored as "312.5".
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property TStackTemperature_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.TStackTemperature, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -9999.9
					Dim maxVal As Double = 9999.9

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0126", _
						  String.Format("Traverse temperature {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						' Text written here reads back through the getter, because F1 output in
						' the invariant culture is accepted by NumberStyles.Number.
						Me.TStackTemperature = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
					End If
				Else
					Me.TStackTemperature = ""
				End If
			End Set
		End Property

		''' <summary>
		''' The wall effects point count is read as a Decimal, so a stored "3.5" parses even though
		''' the setter only ever writes whole numbers.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property NumberWallEffectsPoints_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.NumberWallEffectsPoints, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					' Compared as Decimal here, unlike the Double comparisons in the neighbouring
					' setters; 0 and 99 are both allowed.
					Dim minVal As Decimal = 0.0
					Dim maxVal As Decimal = 99.0

					If value.Value < minVal OrElse value.Value > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0127", _
						  String.Format("Number of wall effects points {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						' F0 rounds after the range check: 4.7 is stored as "5", and 99.4 passes
						' and becomes "99".
						Me.NumberWallEffectsPoints = String.Format(CultureInfo.InvariantCulture, "{0:F0}", value.Value)
					End If
				Else
					Me.NumberWallEffectsPoints = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Yaw angle has an inclusive ±99999.9 range and is written with one decimal place, so
		''' 12.34 is stored as "12.3".
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property YawAngle_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.YawAngle, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -99999.9
					Dim maxVal As Double = 99999.9

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0128", _
						  String.Format("Yaw angle {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						Me.YawAngle = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
					End If
				Else
					Me.YawAngle = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Pitch angle uses the same range and one-decimal rounding as the yaw angle, with its own
		''' message code.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property PitchAngle_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.PitchAngle, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -99999.9
					Dim maxVal As Double = 99999.9

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0129", _
						  String.Format("Pitch angle {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						Me.PitchAngle = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
					End If
				Else
					Me.PitchAngle = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Calculated velocity has an inclusive ±9999.99 range and is written with two decimals, so
		''' 45.678 is stored as "45.68".
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property CalculatedVelocity_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.CalculatedVelocity, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -9999.99
					Dim maxVal As Double = 9999.99

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0130", _
						  String.Format("Calculated velocity {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						Me.CalculatedVelocity = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
					End If
				Else
					Me.CalculatedVelocity = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Replacement velocity mirrors the calculated velocity's range and two-decimal formatting,
		''' under its own message code.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property ReplacementVelocity_() As Nullable(Of Decimal)
			Get
				Dim result As Nullable(Of Decimal)

				Dim val As Decimal
				If Decimal.TryParse(Me.ReplacementVelocity, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
					result = val
				Else
					result = Nothing
				End If

				Return result
			End Get

			Set(ByVal value As Nullable(Of Decimal))
				If value.HasValue Then
					Dim minVal As Double = -9999.99
					Dim maxVal As Double = 9999.99

					If Convert.ToDouble(value.Value) < minVal OrElse Convert.ToDouble(value.Value) > maxVal Then
						MessageRaising.RaiseMessage(SeverityLevel.Critical, "BXQA-0131", _
						  String.Format("Replacement velocity {0} must be between [{1:G},{2:G}] inclusive.", _
							value.Value, minVal, maxVal))
						Throw New ArgumentOutOfRangeException()
					Else
						' The value is rounded to two decimals after the range check, so 9999.994
						' passes and is stored as "9999.99".
						Me.ReplacementVelocity = String.Format(CultureInfo.InvariantCulture, "{0:F2}", value.Value)
					End If
				Else
					Me.ReplacementVelocity = ""
				End If
			End Set
		End Property

#End Region

	End Class
#End Region

End Namespace
