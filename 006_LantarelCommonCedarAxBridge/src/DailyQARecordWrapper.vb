' Wraps a late-bound daily QA record object and exposes its fields as typed properties with fixed
' defaults. The object is held as Object in mcomDailyQAWrapper. Record-wide properties read the
' parent object, but their setters push the value into each of its two child injection records.
' The indexed properties take an InjectionLevelEnum and go through GetInjectionForLevel to pick
' the zero or the upscale child. Every late-bound access sits in a Try block that reports the
' failure through MessageRaising at Debug severity and then returns the property's default, and
' nothing is cached between calls.
Imports Lantarel.Common.General

Public Class DailyQARecordWrapper

	''' <summary>
	''' Selects which child injection record a per-level property works on. StartLevel and
	''' UpperLevel have the same values as Zero and Upscale (1 and 2), so GetInjectionForLevel
	''' treats them identically. NA (0) means use whichever record exists, trying the zero record
	''' first.
	''' </summary>
	Public Enum InjectionLevelEnum
		NA = 0
		Zero = 1
		Upscale = 2
		StartLevel = Zero
		UpperLevel = Upscale
	End Enum

	'   this is the instance of the com object
	Friend mcomDailyQAWrapper As Object

	''' <summary>
	''' Hidden so that no instance can exist without the underlying object, because every member
	''' dereferences mcomDailyQAWrapper without checking it for Nothing.
	''' </summary>
	Private Sub New()

	End Sub

	''' <summary>
	''' Nothing is rejected here because otherwise every later access would fail, be reported, and
	''' quietly return defaults.
	''' </summary>
	Public Sub New(ByVal obj As Object)
		If obj Is Nothing Then
			Throw New ArgumentNullException
		End If

		mcomDailyQAWrapper = obj
	End Sub

	''' <summary>
	''' Returns zero when the value is missing, non-numeric or unreadable. CInt rounds half to even,
	''' so 12.5 becomes 12. A number outside the Integer range throws OverflowException, which is
	''' caught and leaves 0.
	''' </summary>
	Public ReadOnly Property AffectedPID() As Integer
		Get
			Dim retVal As Integer = 0
			Try
				Dim tempVal As Object = mcomDailyQAWrapper.AffectedPID
				If IsNumeric(tempVal) Then
					retVal = CInt(tempVal)
				End If
			Catch ex As Exception
				' Each accessor reports with its own message code, which runs in sequence through
				' the file, so the failing member can be located from the message alone.
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0125", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
	End Property

	''' <summary>
	''' The stored text is matched against enum member names, and that match is case-sensitive. A
	''' numeric string such as "1" or a lowercase name is therefore not defined and yields UNKNOWN.
	''' A null string makes IsDefined throw, which is caught and also yields UNKNOWN.
	''' </summary>
	Public ReadOnly Property TestType() As DailyQATestScaleEnum
		Get
			Dim retVal As DailyQATestScaleEnum = DailyQATestScaleEnum.UNKNOWN

			Try
				' Assigning the late-bound value to a String converts it at run time. A value that
				' cannot convert throws, and the exception is reported by the Catch below.
				Dim tempValStr As String = mcomDailyQAWrapper.TestType
				If [Enum].IsDefined(GetType(DailyQATestScaleEnum), tempValStr) Then
					retVal = CType([Enum].Parse(GetType(DailyQATestScaleEnum), tempValStr), DailyQATestScaleEnum)
				End If
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0126", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
	End Property

	''' <summary>
	''' The getter reads ComponentID from the parent object. The setter, however, writes only to the
	''' child injection records that exist and never touches the parent's field.
	''' </summary>
	Public Property CID() As String
		Get
			Dim retVal As String = ""
			Try
				retVal = mcomDailyQAWrapper.ComponentID
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0127", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
		Set(ByVal value As String)
			' Each child is checked separately, so a record with a single injection still receives
			' the value. Both writes share one Try, so if the zero write throws, the upscale write
			' is skipped.
			Try
				If mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
					mcomDailyQAWrapper.ZeroInjectionRecord.ComponentID = value
				End If

				If mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
					mcomDailyQAWrapper.UpscaleInjectionRecord.ComponentID = value
				End If

			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0128", "Failed late bound call.", ex.Message)
			End Try
		End Set
	End Property

	''' <summary>
	''' Returns Nothing when the parent's value is non-numeric or unreadable. As with CID, the
	''' setter writes to each existing child and leaves the parent's span unchanged.
	''' </summary>
	Public Property InstrumentSpan() As Decimal?
		Get
			Dim retVal As Decimal? = Nothing
			Try
				Dim tempVal As Object = mcomDailyQAWrapper.InstrumentSpan
				If IsNumeric(tempVal) Then
					retVal = CDec(tempVal)
				End If
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0129", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
		Set(ByVal value As Decimal?)
			Try
				' HasValue decides whether the number or Nothing is written. In either case both
				' children are visited.
				If value.HasValue Then
					If mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.ZeroInjectionRecord.InstrumentSpan = value.Value
					End If

					If mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.UpscaleInjectionRecord.InstrumentSpan = value.Value
					End If
				Else
					If mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.ZeroInjectionRecord.InstrumentSpan = Nothing
					End If

					If mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.UpscaleInjectionRecord.InstrumentSpan = Nothing
					End If
				End If

			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0130", "Failed late bound call.", ex.Message)
			End Try
		End Set
	End Property

	''' <summary>
	''' Read from the parent's IsTestOffline flag, but set by writing status text to each child's
	''' OnlineStatus. Injection_IsOffline later compares against the same "OFFLINE" literal.
	''' </summary>
	Public Property IsTestOffLine() As Boolean
		Get
			Dim retVal As Boolean = False
			Try
				retVal = mcomDailyQAWrapper.IsTestOffline
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0131", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
		Set(ByVal value As Boolean)
			Try
				' True maps to "OFFLINE" and False to "ONLINE"; no other status text is ever
				' written by this class.
				If value = True Then
					If mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.ZeroInjectionRecord.OnlineStatus = "OFFLINE"
					End If

					If mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.UpscaleInjectionRecord.OnlineStatus = "OFFLINE"
					End If
				Else
					If mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.ZeroInjectionRecord.OnlineStatus = "ONLINE"
					End If

					If mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
						mcomDailyQAWrapper.UpscaleInjectionRecord.OnlineStatus = "ONLINE"
					End If
				End If

			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0132", "Failed late bound call.", ex.Message)
			End Try
		End Set
	End Property

	''' <summary>
	''' Returns Nothing unless IsDate accepts the value, so an empty or unparseable timestamp never
	''' throws out of this getter.
	''' </summary>
	Public ReadOnly Property TestTime() As DateTime?
		Get
			Dim retVal As DateTime? = Nothing
			Try
				Dim tempVal As Object = mcomDailyQAWrapper.TestTime
				If IsDate(tempVal) Then
					retVal = CDate(tempVal)
				End If
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0133", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
	End Property

   ''' <summary>
   ''' This is the default property, so wrapper(level) returns this value. Like every per-level
   ''' getter, it fetches the child record afresh on each call and returns 0 when that record is
   ''' absent.
   ''' </summary>
   Default Public ReadOnly Property Injection_AffectedPID(ByVal injLvl As InjectionLevelEnum) As Integer
      Get
         Dim retVal As Integer = 0
         ' Fetched outside the Try because GetInjectionForLevel reports its own failures and
         ' returns Nothing, which the check below handles.
         Dim injRecord As Object = GetInjectionForLevel(injLvl)
         If (injRecord IsNot Nothing) Then
            Try
               Dim tempVal As Object = injRecord.AffectedPID
               If IsNumeric(tempVal) Then
                  retVal = CInt(tempVal)
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0134", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' Reads the child's AnalyzerScale field rather than a TestType field. The text is parsed by
   ''' member name in the same case-sensitive way as TestType.
   ''' </summary>
   Public ReadOnly Property Injection_TestType(ByVal injLvl As InjectionLevelEnum) As DailyQATestScaleEnum
      Get
			Dim retVal As DailyQATestScaleEnum = DailyQATestScaleEnum.UNKNOWN
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If injRecord IsNot Nothing Then
            Try
               Dim tempValStr As String = injRecord.AnalyzerScale
					If [Enum].IsDefined(GetType(DailyQATestScaleEnum), tempValStr) Then
						retVal = CType([Enum].Parse(GetType(DailyQATestScaleEnum), tempValStr), DailyQATestScaleEnum)
					End If
				Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0135", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' Taken from the child's CalibrationPID field. Returns 0 when the record is missing, the value
   ''' is non-numeric, or the value is out of Integer range.
   ''' </summary>
   Public ReadOnly Property Injection_TestPID(ByVal injLvl As InjectionLevelEnum) As Integer
      Get
		Dim retVal As Integer = 0
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempVal As Object = injRecord.CalibrationPID
					If IsNumeric(tempVal) Then
						retVal = CInt(tempVal)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0136", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
		End Get
	End Property

   ''' <summary>
   ''' Reads the child's own ComponentID. This is a separate field from the parent ComponentID that
   ''' CID returns.
   ''' </summary>
   Public ReadOnly Property Injection_CID(ByVal injLvl As InjectionLevelEnum) As String
      Get
			Dim retVal As String = ""
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = injRecord.ComponentID
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0137", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' True only when OnlineStatus equals "OFFLINE". Any other text, a missing record or a failed
   ''' call gives False.
   ''' </summary>
   Public ReadOnly Property Injection_IsOffline(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
			Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = (injRecord.OnlineStatus = "OFFLINE")
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0138", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' Per-record span; this is the same field that the InstrumentSpan setter fills on both
   ''' children.
   ''' </summary>
   Public ReadOnly Property Injection_InstrumentSpan(ByVal injLvl As InjectionLevelEnum) As Decimal?
      Get
			Dim retVal As Decimal? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempVal As Object = injRecord.InstrumentSpan
            If IsNumeric(tempVal) Then
               retVal = CDec(tempVal)
            End If

				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0139", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' Reads the child's TStamp. Unlike the end and DAHS timestamps, the OLE Automation zero date is
   ''' not filtered here, so it comes back as a real value.
   ''' </summary>
   Public ReadOnly Property Injection_TestTime(ByVal injLvl As InjectionLevelEnum) As Date?
      Get
			Dim retVal As Date? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               Dim tempVal As Object = injRecord.TStamp
               If IsDate(tempVal) Then
                  retVal = CDate(tempVal)
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0140", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
   End Property

   ''' <summary>
   ''' Parsed by member name, which is the same form the setter writes with ToString, so a value set
   ''' here reads back unchanged. The setter ignores UNKNOWN, leaving the stored text as it was
   ''' instead of writing "UNKNOWN".
   ''' </summary>
   Public Property Injection_Regulations(ByVal injLvl As InjectionLevelEnum) As DailyQATestRegulationsEnum
      Get
			Dim retVal As DailyQATestRegulationsEnum = DailyQATestRegulationsEnum.UNKNOWN
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempValStr As String = injRecord.Regulations
					If [Enum].IsDefined(GetType(DailyQATestRegulationsEnum), tempValStr) Then
						retVal = CType([Enum].Parse(GetType(DailyQATestRegulationsEnum), tempValStr), DailyQATestRegulationsEnum)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0141", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
		End Get
		Set(ByVal value As DailyQATestRegulationsEnum)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

			' Both a child record and a known value are required. Otherwise the assignment is
			' skipped without any message.
			If (injRecord IsNot Nothing) AndAlso (value <> DailyQATestRegulationsEnum.UNKNOWN) Then
				Try
					injRecord.Regulations = value.ToString
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0142", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

   Public Property Injection_EndTStamp(ByVal injLvl As InjectionLevelEnum) As DateTime?
      Get
			Dim retVal As DateTime? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               Dim tempVal As Object = injRecord.InjectionEndTime
               ' The OLE Automation zero date, Date.FromOADate(0), is treated as unset and
               ' returned as Nothing, just like a non-date value.
               If IsDate(tempVal) AndAlso (tempVal <> Date.FromOADate(0)) Then
                  retVal = CDate(tempVal)
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0143", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As DateTime?)
         ' Setting Nothing assigns Nothing to the late-bound field. When no matching child record
         ' exists, the value is dropped without any message.
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               If (value.HasValue) Then
                  ' The Date is passed as given; its Kind and time zone are not adjusted.
                  injRecord.InjectionEndTime = value.Value
               Else
                  injRecord.InjectionEndTime = Nothing
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0144", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same rules as Injection_EndTStamp, applied to the child's DAHSTStamp field: the zero date or
   ''' a non-date reads as Nothing.
   ''' </summary>
   Public Property Injection_DAHSTStamp(ByVal injLvl As InjectionLevelEnum) As DateTime?
      Get
			Dim retVal As DateTime? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               Dim tempVal As Object = injRecord.DAHSTStamp
               If IsDate(tempVal) AndAlso (tempVal <> Date.FromOADate(0)) Then
                  retVal = CDate(tempVal)
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0145", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As DateTime?)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               If (value.HasValue) Then
                  injRecord.DAHSTStamp = value.Value
               Else
                  injRecord.DAHSTStamp = Nothing
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0146", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Returns Nothing when the stored value is non-numeric. CDec keeps the fraction, so 0.125 comes
   ''' back as 0.125 rather than being rounded.
   ''' </summary>
   Public Property Injection_ReferenceValue(ByVal injLvl As InjectionLevelEnum) As Decimal?
      Get
			Dim retVal As Decimal? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempVal As Object = injRecord.ReferenceValue
					If IsNumeric(tempVal) Then
						retVal = CDec(tempVal)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0147", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
      End Get
      Set(ByVal value As Decimal?)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               If (value.HasValue) Then
                  injRecord.ReferenceValue = value.Value
               Else
                  injRecord.ReferenceValue = Nothing
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0148", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same numeric handling as Injection_ReferenceValue, applied to the child's MeasuredValue
   ''' field.
   ''' </summary>
   Public Property Injection_MeasuredValue(ByVal injLvl As InjectionLevelEnum) As Decimal?
      Get
			Dim retVal As Decimal? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempVal As Object = injRecord.MeasuredValue
					If IsNumeric(tempVal) Then
						retVal = CDec(tempVal)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0149", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
      End Get
      Set(ByVal value As Decimal?)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               If (value.HasValue) Then
                  injRecord.MeasuredValue = value.Value
               Else
                  injRecord.MeasuredValue = Nothing
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0150", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same name-based round trip as Injection_Regulations. UNKNOWN is never written, so setting it
   ''' leaves the previous gas level in place.
   ''' </summary>
   Public Property Injection_GasLevel(ByVal injLvl As InjectionLevelEnum) As DailyQATestGasLevelEnum
      Get
			Dim retVal As DailyQATestGasLevelEnum = DailyQATestGasLevelEnum.UNKNOWN
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					Dim tempValStr As String = injRecord.GasLevel
					If [Enum].IsDefined(GetType(DailyQATestGasLevelEnum), tempValStr) Then
						retVal = CType([Enum].Parse(GetType(DailyQATestGasLevelEnum), tempValStr), DailyQATestGasLevelEnum)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0151", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
      End Get
      Set(ByVal value As DailyQATestGasLevelEnum)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) AndAlso (value <> DailyQATestGasLevelEnum.UNKNOWN) Then
				Try
					injRecord.GasLevel = value.ToString
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0152", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

   ''' <summary>
   ''' Returns Nothing for non-numeric text. Setting Nothing writes Nothing to the late-bound field.
   ''' </summary>
   Public Property Injection_AllowableDrift(ByVal injLvl As InjectionLevelEnum) As Decimal?
      Get
			Dim retVal As Decimal? = Nothing
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               Dim tempVal As Object = injRecord.AllowableDrift
               If IsNumeric(tempVal) Then
                  retVal = CDec(tempVal)
               End If

				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0153", "Failed late bound call.", ex.Message)
				End Try
			End If

         Return retVal
      End Get
      Set(ByVal value As Decimal?)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               If (value.HasValue) Then
                  injRecord.AllowableDrift = value.Value
               Else
                  injRecord.AllowableDrift = Nothing
               End If
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0154", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Defaults to True, not False, when the record is missing or the read fails, unlike the Fail
   ''' flags below. CBool accepts a Boolean, a number (any nonzero value is True) or the text
   ''' "True"/"False". Any other text throws, and the default stays.
   ''' </summary>
   Public Property Injection_AbsoluteDrift(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = True
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
					retVal = CBool(injRecord.AbsoluteDrift)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0155", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.AbsoluteDrift = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0156", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Returns False when there is no record or the value cannot convert. The setter writes the
   ''' Boolean unchanged.
   ''' </summary>
   Public Property Injection_FailAbove(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = CBool(injRecord.FailAbove)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0157", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.FailAbove = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0158", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same conversion and defaults as Injection_FailAbove, applied to the child's FailBelow field.
   ''' </summary>
   Public Property Injection_FailBelow(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = CBool(injRecord.FailBelow)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0159", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.FailBelow = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0160", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same conversion and False default as Injection_FailAbove, applied to FailOOC.
   ''' </summary>
   Public Property Injection_FailOOC(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = CBool(injRecord.FailOOC)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0161", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.FailOOC = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0162", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same handling as Injection_FailOOC, applied to the separate FailOOC5Day field.
   ''' </summary>
   Public Property Injection_FailOOC5Day(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = CBool(injRecord.FailOOC5Day)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0163", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.FailOOC5Day = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0164", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same Boolean handling and False default, applied to the child's Manual field.
   ''' </summary>
   Public Property Injection_Manual(ByVal injLvl As InjectionLevelEnum) As Boolean
      Get
         Dim retVal As Boolean = False
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               retVal = CBool(injRecord.Manual)
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0165", "Failed late bound call.", ex.Message)
            End Try
         End If

         Return retVal
      End Get
      Set(ByVal value As Boolean)
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

         If (injRecord IsNot Nothing) Then
            Try
               injRecord.Manual = value
            Catch ex As Exception
               MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0166", "Failed late bound call.", ex.Message)
            End Try
         End If
      End Set
   End Property

   ''' <summary>
   ''' Backed by the child's SystemID field. Returns an empty string when there is no record or the
   ''' read fails.
   ''' </summary>
   Public Property Injection_MID(ByVal injLvl As InjectionLevelEnum) As String
      Get
			Dim retVal As String = ""
         Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					retVal = injRecord.SystemID
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0167", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As String)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					injRecord.SystemID = value
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0168", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

	''' <summary>
	''' Cylinder data lives on each child injection record, so the zero and upscale injections can
	''' name different cylinders.
	''' </summary>
	Public Property Cylinder_ID(ByVal injLvl As InjectionLevelEnum) As String
		Get
			Dim retVal As String = ""
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					retVal = injRecord.CylinderID
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0169", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As String)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					injRecord.CylinderID = value
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0170", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

	Public Property Cylinder_VendorID(ByVal injLvl As InjectionLevelEnum) As String
		Get
			Dim retVal As String = ""
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					retVal = injRecord.CylinderVendorID
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0171", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As String)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					injRecord.CylinderVendorID = value
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0172", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property


	''' <summary>
	''' Stored and returned as free text, with no check against any list of codes.
	''' </summary>
	Public Property Cylinder_GasTypeCode(ByVal injLvl As InjectionLevelEnum) As String
		Get
			Dim retVal As String = ""
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					retVal = injRecord.GasTypeCode
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0173", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As String)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					injRecord.GasTypeCode = value
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0174", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

	Public Property Cylinder_Expiration(ByVal injLvl As InjectionLevelEnum) As Date?
		Get
			Dim retVal As Date? = Nothing
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					Dim tempVal As Object = injRecord.CylinderExpirationDate
					' As with the end and DAHS timestamps, the zero date reads as Nothing.
					If (IsDate(tempVal)) AndAlso (tempVal <> Date.FromOADate(0)) Then
						retVal = CDate(tempVal)
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0175", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As Date?)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					If (value.HasValue) Then
						injRecord.CylinderExpirationDate = value.Value
					Else
						' Clearing calls SetCylinderExpirationToNull on the record instead of
						' assigning Nothing, unlike the other nullable setters.
						injRecord.SetCylinderExpirationToNull()
					End If
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0176", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

	''' <summary>
	''' Backed by FailExpiredCylinder. Defaults to True when no record exists or the read fails, so
	''' a missing record reports as expired. The late-bound value is assigned without CBool, leaving
	''' the conversion to the run-time assignment.
	''' </summary>
	Public Property Cylinder_Expired(ByVal injLvl As InjectionLevelEnum) As Boolean
		Get
			Dim retVal As Boolean = True
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					retVal = injRecord.FailExpiredCylinder
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0177", "Failed late bound call.", ex.Message)
				End Try
			End If

			Return retVal
		End Get
		Set(ByVal value As Boolean)
			Dim injRecord As Object = GetInjectionForLevel(injLvl)

			If (injRecord IsNot Nothing) Then
				Try
					injRecord.FailExpiredCylinder = value
				Catch ex As Exception
					MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0178", "Failed late bound call.", ex.Message)
				End Try
			End If
		End Set
	End Property

   ''' <summary>
   ''' Resolves a level to a child record on every call. Zero and Upscale pick their own record, and
   ''' NA returns the zero record if present, otherwise the upscale one. Any other numeric value
   ''' matches no case and returns Nothing. A failed call is reported and also returns Nothing, so
   ''' callers cannot tell a failure from a missing record.
   ''' </summary>
   Private Function GetInjectionForLevel(ByVal injLvl As InjectionLevelEnum) As Object
      Dim injRecord As Object = Nothing

      Try
         ' StartLevel and UpperLevel share values with Zero and Upscale, so they fall into the
         ' same cases.
         Select Case injLvl
            Case InjectionLevelEnum.Zero
               injRecord = mcomDailyQAWrapper.ZeroInjectionRecord
            Case InjectionLevelEnum.Upscale
               injRecord = mcomDailyQAWrapper.UpscaleInjectionRecord
            Case InjectionLevelEnum.NA
               injRecord = mcomDailyQAWrapper.ZeroInjectionRecord
               ' Fallback for records that carry only an upscale injection. If both are absent,
               ' the result is Nothing.
               If injRecord Is Nothing Then
                  injRecord = mcomDailyQAWrapper.UpscaleInjectionRecord
               End If
         End Select
      Catch ex As Exception
         MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0179", "Failed late bound call.", ex.Message)
      End Try

      Return injRecord
   End Function

	''' <summary>
	''' Returns False both when the parent has no zero injection record and when the query fails.
	''' </summary>
	Public ReadOnly Property HasZeroInjectionRecord() As Boolean
		Get
			Dim retVal As Boolean = False
			Try
				retVal = (mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing)
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0180", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
	End Property

	''' <summary>
	''' Returns False both when the parent has no upscale injection record and when the query fails.
	''' </summary>
	Public ReadOnly Property HasUpscaleInjectionRecord() As Boolean
		Get
			Dim retVal As Boolean = False
			Try
				retVal = (mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing)
			Catch ex As Exception
				MessageRaising.RaiseMessage(SeverityLevel.Debug, "CCAXB-0181", "Failed late bound call.", ex.Message)
			End Try
			Return retVal
		End Get
	End Property

End Class
