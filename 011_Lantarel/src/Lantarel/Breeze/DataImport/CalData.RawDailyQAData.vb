' Two adapters that expose a daily QA calibration test through the IDailyQAData interface, each
' over a different kind of backing record, plus the OOCStatus code enum. RawAccessDBDailyQAData
' keeps up to two CalRecord objects, one for the zero injection and one for the upscale injection.
' Its per-injection properties route through FindInjectionRecord and translate between the
' interface enums and the CalRecord enums, raising a warning instead of storing when no record
' matches. RawDIWrapperDailyQAData forwards nearly every property to one DailyQARecordWrapper,
' converting the injection level with GasLevelEnumConversion on each call. It also derives a
' summary time in its constructor as the latest of the test time and the relevant injection end
' stamps, and the Injection_EndTStamp setter keeps pushing that time forward.
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

    ''' <summary>
    ''' The first eight members carry distinct codes 0 to 7, and every member after them reuses one
    ''' of those codes. For example, CType(2, OOCStatus) equals both OOC_Expired and [True], so a
    ''' stored or compared value cannot tell an alias from the member it copies.
    ''' </summary>
    Public Enum OOCStatus
        IC = 0
        OOC_Failed = 1
        OOC_Expired = 2
        OOC_Expired_NoSGP = 3
        OOC_NSD = 4
        OOC_ProbableNSD = 5
        OOC_Dual = 6
        NA_DefaultHighRange = 7
        DualRangeAfterFailedCal = OOC_Dual
        ''' <summary>
        ''' The brackets are required because True is a Visual Basic keyword; the member itself is
        ''' just the code 2.
        ''' </summary>
        [True] = OOC_Expired
        TrueWithInvalidCycles = OOC_Expired_NoSGP
        InvalidAfterFailedCal = OOC_Failed
        NotSufficientData = OOC_NSD
        ProbablyNSD = OOC_ProbableNSD
    End Enum

    Partial Public Class RawAccessDBDailyQAData
        Implements Lantarel.Breeze.DataImport.IDailyQAData

#Region "Member Variables"

        Private mUSPID As String                                        'Unique sequential plant ID.
        Private mParamName As String                                    'Name of the parameter.
        ''' <summary>
        ''' Record for the zero injection. FindInjectionRecord returns it for Zero and prefers it
        ''' for NA. It may be Nothing, so every accessor checks it before use.
        ''' </summary>
        Private mZeroScaleRecord As Lantarel.Common.CedarAxBridge.CalRecord
        ''' <summary>
        ''' Record for the upscale injection, returned for Upscale and used for NA only when the
        ''' zero record is Nothing.
        ''' </summary>
        Private mUpscaleRecord As Lantarel.Common.CedarAxBridge.CalRecord
        Private mSummaryTime As DateTime                                'The summary test time of the test.
        Private mRecordTime As DateTime                                 'The record time. (created time)
        ''' <summary>
        ''' Kept alongside the records' own InstrumentSpan values; the property setter writes both,
        ''' but the getter reads only this field.
        ''' </summary>
        Private mInstrumentSpan As Nullable(Of Decimal)                 'The instrument span.
        ''' <summary>
        ''' Mirrored into each existing record's OnlineStatus by the IsTestOffline setter.
        ''' </summary>
        Private mIsOffline As Boolean                                   'Is the test offline?
        ''' <summary>
        ''' The only input to IsCalibrationTest and IsInterferenceTest in this class.
        ''' </summary>
        Private mAnalyzerScale As Lantarel.Common.CedarAxBridge.CalAnalyzerScale

#End Region


#Region "Properties - Injection & Exhaust Test Related"


#Region "Properties - Gas Level"

        ''' <summary>
        ''' Reads the gas level of the record chosen by FindInjectionRecord. Zero, Mid and High map
        ''' one to one, while any other CalGasLevel, or a missing record, reads as NA. An NA result
        ''' therefore does not show whether the record exists.
        ''' </summary>
        Public Property Injection_GasLevel(ByVal injLvl As Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum) As IDailyQAData.GasLevelEnum Implements IDailyQAData.Injection_GasLevel
            Get
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    Select Case rec.GasLevel
                        Case Lantarel.Common.CedarAxBridge.CalGasLevel.Zero
                            Return IDailyQAData.GasLevelEnum.ZERO
                        Case Lantarel.Common.CedarAxBridge.CalGasLevel.Mid
                            Return IDailyQAData.GasLevelEnum.MID
                        Case Lantarel.Common.CedarAxBridge.CalGasLevel.High
                            Return IDailyQAData.GasLevelEnum.HIGH
                        Case Else
                            Return IDailyQAData.GasLevelEnum.NA
                    End Select
                Else
                    Return IDailyQAData.GasLevelEnum.NA
                End If
            End Get

            Set(ByVal value As IDailyQAData.GasLevelEnum)
                ' Only ZERO, MID and HIGH are written. Setting NA, or any other value, on an
                ' existing record leaves its previous gas level unchanged and only raises a
                ' warning.
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    Select Case value
                        Case IDailyQAData.GasLevelEnum.ZERO
                            rec.GasLevel = Lantarel.Common.CedarAxBridge.CalGasLevel.Zero
                        Case IDailyQAData.GasLevelEnum.MID
                            rec.GasLevel = Lantarel.Common.CedarAxBridge.CalGasLevel.Mid
                        Case IDailyQAData.GasLevelEnum.HIGH
                            rec.GasLevel = Lantarel.Common.CedarAxBridge.CalGasLevel.High
                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0437", String.Format( _
                                                                            "Unable to set gas level for '{0}' injection level, unknown gas level code.", injLvl.ToString()))
                    End Select
                Else
                    ' Nothing is stored when no record is found. For the NA injection level this
                    ' happens only when both the zero and upscale records are Nothing.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0438", String.Format( _
                                                                    "Unable to set manual flag for '{0}' injection level, record does not exist.", injLvl.ToString()))
                End If
            End Set
        End Property

#End Region

#Region "Properties - Manual"

        ''' <summary>
        ''' A missing record reads as False, the same as a record whose Manual flag is False.
        ''' </summary>
        Public Property Injection_Manual(ByVal injLvl As Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_Manual
            Get
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    Return rec.Manual
                Else
                    Return False
                End If
            End Get

            Set(ByVal value As Boolean)
                ' The flag is written only to the one record FindInjectionRecord picks. With NA,
                ' that is the zero record whenever it exists.
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    rec.Manual = value
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0439", String.Format( _
                                                                    "Unable to set manual flag for '{0}' injection level, record does not exist.", injLvl.ToString()))
                End If
            End Set
        End Property

#End Region

#Region "Properties - Measured Value"

        ''' <summary>
        ''' Returns Nothing both when the record is missing and when its measured value is empty, so
        ''' callers cannot distinguish the two.
        ''' </summary>
        Public Property Injection_MeasuredValue(ByVal injLvl As Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum) As System.Nullable(Of Decimal) Implements IDailyQAData.Injection_MeasuredValue
            Get
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing AndAlso rec.MeasuredValue.HasValue) Then
                    Return rec.MeasuredValue
                Else
                    Return Nothing
                End If
            End Get

            Set(ByVal value As System.Nullable(Of Decimal))
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    If (value.HasValue) Then
                        ' The Decimal is narrowed to Single, so values with more than about seven
                        ' significant digits do not read back exactly as they were set.
                        rec.MeasuredValue = CType(value, Single?)
                    Else
                        ' Clearing is passed through, so setting Nothing empties the record's
                        ' value rather than leaving the old one.
                        rec.MeasuredValue = Nothing
                    End If
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0440", String.Format( _
                                                                    "Unable to set measure value for '{0}' injection level, record does not exist.", injLvl.ToString()))
                End If
            End Set
        End Property

#End Region

#Region "Properties - Reference Value"

        ''' <summary>
        ''' Follows the same lookup and Nothing rules as Injection_MeasuredValue, but for the
        ''' reference value.
        ''' </summary>
        Public Property Injection_ReferenceValue(ByVal injLvl As Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum) As System.Nullable(Of Decimal) Implements IDailyQAData.Injection_ReferenceValue
            Get
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing AndAlso rec.ReferenceValue.HasValue) Then
                    Return rec.ReferenceValue
                Else
                    Return Nothing
                End If
            End Get

            Set(ByVal value As System.Nullable(Of Decimal))
                Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = FindInjectionRecord(injLvl)
                If (rec IsNot Nothing) Then
                    If (value.HasValue) Then
                        ' Narrowed to Single precision just as the measured value is, so a Decimal
                        ' reference value may lose digits on the way into the record.
                        rec.ReferenceValue = CType(value, Single?)
                    Else
                        rec.ReferenceValue = Nothing
                    End If
                Else
                    ' As with the other setters, a missing record means the value is dropped and
                    ' only a warning is raised.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0441", String.Format( _
                                                                    "Unable to set reference value for '{0}' injection level, record does not exist.", injLvl.ToString()))
                End If
            End Set
        End Property

#End Region


#End Region


#Region "Properties - General"


        ''' <summary>
        ''' The setter stores the value in the field and then copies it into each record that
        ''' exists. The getter returns only the field, so a span changed directly on a record
        ''' afterwards is not reflected here.
        ''' </summary>
        Public Property InstrumentSpan() As System.Nullable(Of Decimal) Implements IDailyQAData.InstrumentSpan
            Get
                Return mInstrumentSpan
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                mInstrumentSpan = value
                If (mZeroScaleRecord IsNot Nothing) Then
                    If (value.HasValue) Then
                        mZeroScaleRecord.InstrumentSpan = value
                    Else
                        mZeroScaleRecord.InstrumentSpan = Nothing
                    End If
                End If
                If (mUpscaleRecord IsNot Nothing) Then
                    If (value.HasValue) Then
                        mUpscaleRecord.InstrumentSpan = value
                    Else
                        mUpscaleRecord.InstrumentSpan = Nothing
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' True for the low, high, autorange and preferred span scales and for the dual span scale.
        ''' Interference and every other scale give False.
        ''' </summary>
        Public ReadOnly Property IsCalibrationTest() As Boolean Implements IDailyQAData.IsCalibrationTest
            Get
                Select Case mAnalyzerScale
                    Case Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Span_Low, _
                    Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Span_High, _
                    Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Span_Autorange, _
                    Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Span_Pref
                        Return True

                    Case Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Span_Dual
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' True only for the Interference analyzer scale.
        ''' </summary>
        Public ReadOnly Property IsInterferenceTest() As Boolean Implements IDailyQAData.IsInterferenceTest
            Get
                Select Case mAnalyzerScale
                    Case Lantarel.Common.CedarAxBridge.CalAnalyzerScale.Interference
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Keeps the flag in a field and also mirrors it into the records' OnlineStatus, so both
        ''' stay in step only when changes go through this setter.
        ''' </summary>
        Public Property IsTestOffline() As Boolean Implements IDailyQAData.IsTestOffline
            Get
                Return mIsOffline
            End Get
            Set(ByVal value As Boolean)
                mIsOffline = value

                'Update the record
                Dim newStatus As Lantarel.Common.CedarAxBridge.CalOnlineStatus = Lantarel.Common.CedarAxBridge.CalOnlineStatus.NA
                If (value) Then
                    newStatus = Lantarel.Common.CedarAxBridge.CalOnlineStatus.Offline
                Else
                    newStatus = Lantarel.Common.CedarAxBridge.CalOnlineStatus.Online
                End If

                ' Each record is updated only if present; a missing record is skipped without a
                ' warning here, unlike the per-injection setters.
                If (mZeroScaleRecord IsNot Nothing) Then
                    mZeroScaleRecord.OnlineStatus = newStatus
                End If

                If (mUpscaleRecord IsNot Nothing) Then
                    mUpscaleRecord.OnlineStatus = newStatus
                End If

            End Set
        End Property

        Public ReadOnly Property ParamName() As String Implements IDailyQAData.ParamName
            Get
                Return mParamName
            End Get
        End Property

        Public ReadOnly Property RecordTime() As DateTime Implements IDailyQAData.RecordTime
            Get
                Return mRecordTime
            End Get
        End Property

        Public ReadOnly Property SummaryTime() As DateTime Implements IDailyQAData.SummaryTime
            Get
                Return mSummaryTime
            End Get
        End Property

        Public ReadOnly Property USPID() As String Implements IDailyQAData.USPID
            Get
                Return mUSPID
            End Get
        End Property

#End Region


#Region "Private Methods"

        ''' <summary>
        ''' Resolves an injection level to the backing record. Zero gives the zero record, Upscale
        ''' gives the upscale record, and NA gives the zero record or, if that is Nothing, the
        ''' upscale record. Every per-injection property relies on this lookup: a Nothing result
        ''' makes getters return their defaults and setters raise a warning.
        ''' </summary>
        Private Function FindInjectionRecord(ByVal injLvl As Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum) As Lantarel.Common.CedarAxBridge.CalRecord
            Select Case injLvl
                Case Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum.Zero
                    Return mZeroScaleRecord

                Case Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum.Upscale
                    Return mUpscaleRecord

                Case Lantarel.Breeze.DataImport.IDailyQAData.InjectionLevelEnum.NA
                    ' Falling back to the upscale record lets NA work when only one injection was
                    ' recorded. If both exist, NA always means the zero record.
                    Dim rec As Lantarel.Common.CedarAxBridge.CalRecord = mZeroScaleRecord
                    If (rec Is Nothing) Then
                        rec = mUpscaleRecord
                    End If
                    Return rec
            End Select

            ' Reached only for an injection level not listed above.
            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Adapter over a single DailyQARecordWrapper. Almost every member converts the injection level
    ''' and forwards to the wrapper, so the wrapper holds the state, while this class keeps the unit
    ''' ID, parameter name, component type and summary time itself.
    ''' </summary>
    Public Class RawDIWrapperDailyQAData
        Implements Lantarel.Breeze.DataImport.IDailyQAData

#Region "Member Variables"

        Private mUSPID As String                                        'Unique sequential plant ID.
        ''' <summary>
        ''' Passed in at construction and returned unchanged by ComponentType; it may be Nothing.
        ''' </summary>
        Private mComponentType As Nullable(Of XmlMonPlan.ComponentTypeCodeType)
        Private mParamName As String 'Name of the parameter.
        ''' <summary>
        ''' Friend access lets other code in the assembly change the wrapper directly, which
        ''' bypasses the summary-time tracking done in Injection_EndTStamp.
        ''' </summary>
        Friend mRecordData As Lantarel.Common.CedarAxBridge.DailyQARecordWrapper
        ''' <summary>
        ''' Starts at the record's test time and is only ever raised to a later injection end stamp,
        ''' never lowered.
        ''' </summary>
        Private mSummaryTime As DateTime                                'The summary test time of the test.

#End Region


#Region "New"


        ''' <summary>
        ''' Being private, this blocks construction without a record, so every instance has a
        ''' wrapper that the forwarding properties can use without a Nothing check.
        ''' </summary>
        Private Sub New()
            'No default constructor.
        End Sub

        ''' <summary>
        ''' Only a Nothing qaRecord is rejected; unitID, desc and compType may be Nothing. The
        ''' summary time starts at TestTime, or DateTime.MinValue when TestTime is empty, and is
        ''' raised to any later end stamp. For example, with a test time of 08:00, a zero end of
        ''' 08:10 and an upscale end of 08:25, the summary time becomes 08:25.
        ''' </summary>
        Public Sub New(ByVal unitID As String, ByVal desc As String, ByVal compType As Nullable(Of XmlMonPlan.ComponentTypeCodeType), ByVal qaRecord As Lantarel.Common.CedarAxBridge.DailyQARecordWrapper)

            If (qaRecord Is Nothing) Then
                Throw New ArgumentNullException()
            End If
            mUSPID = unitID
            mParamName = desc
            mComponentType = compType
            mRecordData = qaRecord

            'Find the lastest injection time start.
            'Assume it will be the end of the latest injection.
            mSummaryTime = qaRecord.TestTime.GetValueOrDefault()

            'Figure out what the "Summary Time" is.
            Select Case qaRecord.TestType
                ' For span and autorange tests, both the zero and the upscale end stamps can raise
                ' the summary time; empty stamps are skipped.
                Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Autorange_Auto, _
                     Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Autorange_Manual, _
                     Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_High, _
                     Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Low

                    ' Is there an END injection
                    If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).HasValue) Then
                        ' The strict comparison means an end stamp equal to the current summary
                        ' time leaves it unchanged.
                        If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).GetValueOrDefault() > mSummaryTime) Then
                            mSummaryTime = qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).GetValueOrDefault()
                        End If
                    End If

                    If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).HasValue) Then
                        If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).GetValueOrDefault() > mSummaryTime) Then
                            mSummaryTime = qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).GetValueOrDefault()
                        End If
                    End If

                ' The daily response check weighs the same two end stamps as a span test, although
                ' IsCalibrationTest does not count it as a calibration.
                Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.DailyCalReponseCheck
                    ' Is there an END injection
                    If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).HasValue) Then
                        If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).GetValueOrDefault() > mSummaryTime) Then
                            mSummaryTime = qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero).GetValueOrDefault()
                        End If
                    End If

                    If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).HasValue) Then
                        If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).GetValueOrDefault() > mSummaryTime) Then
                            mSummaryTime = qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale).GetValueOrDefault()
                        End If
                    End If

                ' Interference tests have a single injection, so only the NA end stamp is
                ' considered.
                Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Interference
                    ' Is there an END injection
                    If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA).HasValue) Then
                        If (qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA).GetValueOrDefault() > mSummaryTime) Then
                            mSummaryTime = qaRecord.Injection_EndTStamp(Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA).GetValueOrDefault()
                        End If
                    End If

                ' Any other test type keeps TestTime as the summary time; all fields are already
                ' assigned, so returning early skips nothing.
                Case Else
                    Return
            End Select


        End Sub

#End Region

#Region "Properties - General"


        ''' <summary>
        ''' Forwarded unchanged from the wrapper.
        ''' </summary>
        Public ReadOnly Property AffectedPID() As Integer Implements IDailyQAData.AffectedPID
            Get
                Return mRecordData.AffectedPID
            End Get
        End Property


        ''' <summary>
        ''' Only Span_Low and Span_High map to a scale. Both autorange types, the response check and
        ''' interference all read as NA.
        ''' </summary>
        Public ReadOnly Property AnalyzerScale() As IDailyQAData.AnalyzerScaleEnum Implements IDailyQAData.AnalyzerScale
            Get
                Select Case mRecordData.TestType
                    Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Low
                        Return IDailyQAData.AnalyzerScaleEnum.LOW

                    Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_High
                        Return IDailyQAData.AnalyzerScaleEnum.HIGH

                    Case Else
                        Return IDailyQAData.AnalyzerScaleEnum.NA
                End Select
            End Get
        End Property

        ''' <summary>
        ''' This is the Calibration ID.
        ''' </summary>
        Public Property CID() As String Implements IDailyQAData.CID
            Get
                ' The calibration ID is read from and written to the wrapper's record-level CID,
                ' independent of any injection level.
                Return mRecordData.CID
            End Get
            Set(ByVal value As String)
                mRecordData.CID = value
            End Set
        End Property

        Public ReadOnly Property ComponentType() As System.Nullable(Of XmlMonPlan.ComponentTypeCodeType) Implements IDailyQAData.ComponentType
            Get
                Return mComponentType
            End Get
        End Property

        ''' <summary>
        ''' Like the other cylinder properties below, this converts the injection level with
        ''' GasLevelEnumConversion and then reads or writes the wrapper's value for that level.
        ''' </summary>
        Public Property Cylinder_Expiration(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Nullable(Of DateTime) Implements IDailyQAData.Cylinder_Expiration
            Get
                Return mRecordData.Cylinder_Expiration(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                mRecordData.Cylinder_Expiration(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        Public Property Cylinder_GasTypeCode(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_GasTypeCode
            Get
                Return mRecordData.Cylinder_GasTypeCode(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As String)
                mRecordData.Cylinder_GasTypeCode(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property


        ''' <summary>
        ''' The cylinder identifier.
        ''' </summary>
        Public Property Cylinder_ID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_ID
            Get
                Return mRecordData.Cylinder_ID(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As String)
                mRecordData.Cylinder_ID(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        Public Property Cylinder_VendorID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_VendorID
            Get
                Return mRecordData.Cylinder_VendorID(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As String)
                mRecordData.Cylinder_VendorID(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        ''' <summary>
        ''' Reports what the wrapper holds; this class never creates or removes injection records.
        ''' </summary>
        Public ReadOnly Property HasUpscaleInjectionRecord() As Boolean Implements IDailyQAData.HasUpscaleInjectionRecord
            Get
                Return mRecordData.HasUpscaleInjectionRecord
            End Get
        End Property

        Public ReadOnly Property HasZeroInjectionRecord() As Boolean Implements IDailyQAData.HasZeroInjectionRecord
            Get
                Return mRecordData.HasZeroInjectionRecord
            End Get
        End Property


#End Region

#Region "Properties - Injection & Exhaust Test Related"


#Region "Properties - CID"


        Public Property Injection_CID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Injection_CID
            Get
                ' The getter reads the CID stored for the requested injection level.
                Return mRecordData.Injection_CID(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As String)
                mRecordData.CID = value
            End Set
        End Property

#End Region


#Region "Properties - Drift"


        ''' <summary>
        ''' The drift properties forward to the wrapper per converted injection level without
        ''' changing the values.
        ''' </summary>
        Public Property Injection_AbsoluteDrift(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_AbsoluteDrift
            Get
                Return mRecordData.Injection_AbsoluteDrift(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_AbsoluteDrift(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        Public Property Injection_AllowableDrift(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As System.Nullable(Of Decimal) Implements IDailyQAData.Injection_AllowableDrift
            Get
                Return mRecordData.Injection_AllowableDrift(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                mRecordData.Injection_AllowableDrift(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

#End Region


#Region "Properties - Calibration End Date"

        ''' <summary>
        ''' The setter stores the stamp and then raises mSummaryTime if the new stamp is later.
        ''' Clearing a stamp or setting an earlier one never lowers it: with a summary of 08:25,
        ''' setting 08:05 keeps 08:25, while setting 09:00 moves it to 09:00. Unlike the
        ''' constructor, this applies to every test type and every injection level.
        ''' </summary>
        Public Property Injection_EndTStamp(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Nullable(Of DateTime) Implements IDailyQAData.Injection_EndTStamp
            Get
                Return mRecordData.Injection_EndTStamp(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                mRecordData.Injection_EndTStamp(GasLevelEnumConversion(injLvl)) = value

                If (value.HasValue) Then
                    If (value.GetValueOrDefault() > mSummaryTime) Then
                        mSummaryTime = value.GetValueOrDefault()
                    End If
                End If
            End Set
        End Property

#End Region


#Region "Properties - OOC"

        ''' <summary>
        ''' The fail flags below are stored per injection level in the wrapper and are only
        ''' converted and forwarded here.
        ''' </summary>
        Public Property Injection_FailAbove(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailAbove
            Get
                Return mRecordData.Injection_FailAbove(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_FailAbove(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property


        Public Property Injection_FailBelow(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailBelow
            Get
                Return mRecordData.Injection_FailBelow(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_FailBelow(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by the wrapper's Cylinder_Expired flag for that injection level, so setting
        ''' either name changes the same value.
        ''' </summary>
        Public Property Injection_FailExpired(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailExpired
            Get
                Return mRecordData.Cylinder_Expired(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Cylinder_Expired(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        Public Property Injection_FailOOC(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailOOC
            Get
                Return mRecordData.Injection_FailOOC(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_FailOOC(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

        Public Property Injection_FailOOC5Day(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailOOC5Day
            Get
                Return mRecordData.Injection_FailOOC5Day(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_FailOOC5Day(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

#End Region


#Region "Properties - Gas Level & Manual"


        ''' <summary>
        ''' Maps the wrapper's GAS_ZERO, GAS_MID and GAS_HIGH to the interface values. Both an
        ''' explicit NA and any unlisted code read as NA.
        ''' </summary>
        Public Property Injection_GasLevel(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As IDailyQAData.GasLevelEnum Implements IDailyQAData.Injection_GasLevel
            Get
                Select Case mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl))
                    Case Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_ZERO
                        Return IDailyQAData.GasLevelEnum.ZERO
                    Case Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_HIGH
                        Return IDailyQAData.GasLevelEnum.HIGH
                    Case Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_MID
                        Return IDailyQAData.GasLevelEnum.MID
                    Case Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.NA
                        Return IDailyQAData.GasLevelEnum.NA
                    Case Else
                        Return IDailyQAData.GasLevelEnum.NA
                End Select
            End Get
            Set(ByVal value As IDailyQAData.GasLevelEnum)
                ' Unlike the other class, NA and unknown values are still written, both as the
                ' wrapper's NA, so setting NA does clear an earlier gas level here.
                Select Case value
                    Case IDailyQAData.GasLevelEnum.ZERO
                        mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl)) = Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_ZERO
                    Case IDailyQAData.GasLevelEnum.HIGH
                        mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl)) = Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_HIGH
                    Case IDailyQAData.GasLevelEnum.MID
                        mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl)) = Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.GAS_MID
                    Case IDailyQAData.GasLevelEnum.NA
                        mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl)) = Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.NA
                    Case Else
                        mRecordData.Injection_GasLevel(GasLevelEnumConversion(injLvl)) = Lantarel.Common.CedarAxBridge.DailyQATestGasLevelEnum.NA
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Forwarded per converted injection level with no extra handling.
        ''' </summary>
        Public Property Injection_Manual(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_Manual
            Get
                Return mRecordData.Injection_Manual(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As Boolean)
                mRecordData.Injection_Manual(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

#End Region


#Region "Properties - Measured Value"

        ''' <summary>
        ''' No local checks or rounding; the value goes to and from the wrapper as given.
        ''' </summary>
        Public Property Injection_MeasuredValue(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As System.Nullable(Of Decimal) Implements IDailyQAData.Injection_MeasuredValue
            Get
                Return mRecordData.Injection_MeasuredValue(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                mRecordData.Injection_MeasuredValue(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

#End Region

#Region "Properties - Reference Value"

        Public Property Injection_ReferenceValue(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As System.Nullable(Of Decimal) Implements IDailyQAData.Injection_ReferenceValue
            Get
                Return mRecordData.Injection_ReferenceValue(GasLevelEnumConversion(injLvl))
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                mRecordData.Injection_ReferenceValue(GasLevelEnumConversion(injLvl)) = value
            End Set
        End Property

#End Region


#End Region


#Region "Properties - General"


        ''' <summary>
        ''' Unlike the other class there is no local copy; the span lives only in the wrapper.
        ''' </summary>
        Public Property InstrumentSpan() As Nullable(Of Decimal) Implements IDailyQAData.InstrumentSpan
            Get
                Return mRecordData.InstrumentSpan
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                mRecordData.InstrumentSpan = value
            End Set
        End Property

        ''' <summary>
        ''' True only for the four span and autorange test types. The daily response check and
        ''' interference give False, even though the constructor treats the response check like a
        ''' span test.
        ''' </summary>
        Public ReadOnly Property IsCalibrationTest() As Boolean Implements IDailyQAData.IsCalibrationTest
            Get
                Select Case mRecordData.TestType
                    Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Low, _
                    Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_High, _
                    Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Autorange_Auto, _
                    Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Span_Autorange_Manual
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the Interference case that the constructor uses to pick the NA end stamp.
        ''' </summary>
        Public ReadOnly Property IsInterferenceTest() As Boolean Implements IDailyQAData.IsInterferenceTest
            Get
                Select Case mRecordData.TestType
                    Case Lantarel.Common.CedarAxBridge.DailyQATestScaleEnum.Interference
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Stored only in the wrapper, so this reads back whatever the wrapper holds, including
        ''' changes made through mRecordData.
        ''' </summary>
        Public Property IsTestOffline() As Boolean Implements IDailyQAData.IsTestOffline
            Get
                Return mRecordData.IsTestOffLine
            End Get
            Set(ByVal value As Boolean)
                mRecordData.IsTestOffLine = value
            End Set
        End Property

        Public ReadOnly Property ParamName() As String Implements IDailyQAData.ParamName
            Get
                Return mParamName
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw test time, or DateTime.MinValue when it is empty. SummaryTime can be
        ''' later than this value because it tracks injection end stamps.
        ''' </summary>
        Public ReadOnly Property RecordTime() As DateTime Implements IDailyQAData.RecordTime
            Get
                Return mRecordData.TestTime.GetValueOrDefault()
            End Get
        End Property

        Public ReadOnly Property SummaryTime() As DateTime Implements IDailyQAData.SummaryTime
            Get
                Return mSummaryTime
            End Get
        End Property

        Public ReadOnly Property USPID() As String Implements IDailyQAData.USPID
            Get
                Return mUSPID
            End Get
        End Property

        ''' <summary>
        ''' Maps the interface injection level to the wrapper's enum by name. Any value not listed
        ''' falls back to NA, so every forwarded per-injection property receives a level the wrapper
        ''' defines.
        ''' </summary>
        Private Function GasLevelEnumConversion(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum
            Select Case injLvl
                Case IDailyQAData.InjectionLevelEnum.Zero
                    Return Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Zero

                Case IDailyQAData.InjectionLevelEnum.Upscale
                    Return Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.Upscale

                Case IDailyQAData.InjectionLevelEnum.NA
                    Return Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA

                Case Else
                    Return Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA
            End Select
        End Function

#End Region

    End Class
End Class
End Namespace
