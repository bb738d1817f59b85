Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport

Partial Public Class CalData

    ''' <summary>
    ''' One daily QA test read from the DAHS calibration table: a zero and an upscale injection
    ''' record, either of which may be missing. Setting a value writes it to the record of that
    ''' level.
    ''' </summary>
    Partial Public Class RawAccessDBDailyQAData

        ''' <summary>
        ''' Returned unchanged by ComponentType; it comes only from the constructor argument, so it
        ''' may be Nothing, and no setter on this class writes it.
        ''' </summary>
        Private mComponentType As Nullable(Of XmlMonPlan.ComponentTypeCodeType)

        ''' <summary>
        ''' The summary time is the latest of the records' times and injection end times; the
        ''' record time is the time of the zero record, else of the upscale record.
        ''' </summary>
        Public Sub New(ByVal unitID As String, ByVal paramName As String, ByVal zeroRecord As CalRecord,
                       ByVal compType As Nullable(Of XmlMonPlan.ComponentTypeCodeType), ByVal upscaleRecord As CalRecord)
            ' The identifiers and both record references are stored before the Nothing check, so a
            ' summary built with neither record still keeps its unit and parameter, while the
            ' time, scale, offline and span fields keep their defaults.
            mUSPID = unitID
            mParamName = paramName
            mZeroScaleRecord = zeroRecord
            mUpscaleRecord = upscaleRecord
            mComponentType = compType
            ' The zero record wins whenever it exists, so record time, analyzer scale, offline
            ' state and instrument span all come from it, and from the upscale record only when
            ' the zero record is Nothing.
            Dim first As CalRecord = If(zeroRecord, upscaleRecord)
            ' With neither record there is nothing to read, and the summary time is not touched
            ' either.
            If first Is Nothing Then Return
            mRecordTime = first.TStamp
            mAnalyzerScale = first.AnalyzerScale
            ' Only an online status of exactly Offline marks the test offline; every other status
            ' value leaves it online.
            mIsOffline = (first.OnlineStatus = CalOnlineStatus.Offline)
            ' InstrumentSpan is a nullable Single; it is converted to Decimal only when present,
            ' otherwise mInstrumentSpan keeps its prior value.
            If first.InstrumentSpan.HasValue Then mInstrumentSpan = CDec(first.InstrumentSpan.Value)
            ' Each present record can only push mSummaryTime later, via its TStamp or its
            ' injection end. Example: zero record at 08:10 ending 08:14 and upscale record at
            ' 08:20 ending 08:25 give a summary time of 08:25 and a record time of 08:10.
            For Each rec As CalRecord In {zeroRecord, upscaleRecord}
                If rec Is Nothing Then Continue For
                If rec.TStamp > mSummaryTime Then mSummaryTime = rec.TStamp
                If rec.InjEndTStamp.HasValue AndAlso rec.InjEndTStamp.Value > mSummaryTime Then mSummaryTime = rec.InjEndTStamp.Value
            Next
        End Sub

        ''' <summary>
        ''' Reads from whichever record FindInjectionRecord returns for the NA level; writing sets
        ''' the CID on both records, so the two injections stay tied to one component.
        ''' </summary>
        Public Property CID() As String Implements IDailyQAData.CID
            Get
                Dim rec As CalRecord = FindInjectionRecord(IDailyQAData.InjectionLevelEnum.NA)
                Return If(rec Is Nothing, Nothing, rec.CID)
            End Get
            Set(ByVal value As String)
                If mZeroScaleRecord IsNot Nothing Then mZeroScaleRecord.CID = value
                If mUpscaleRecord IsNot Nothing Then mUpscaleRecord.CID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads as 0 when FindInjectionRecord finds no record for the NA level.
        ''' </summary>
        Public ReadOnly Property AffectedPID() As Integer Implements IDailyQAData.AffectedPID
            Get
                Dim rec As CalRecord = FindInjectionRecord(IDailyQAData.InjectionLevelEnum.NA)
                Return If(rec Is Nothing, 0, rec.AffectedPID)
            End Get
        End Property

        Public ReadOnly Property ComponentType() As Nullable(Of XmlMonPlan.ComponentTypeCodeType) Implements IDailyQAData.ComponentType
            Get
                Return mComponentType
            End Get
        End Property

        ''' <summary>
        ''' Only the low and high span scales map to a scale; every other scale reports NA.
        ''' </summary>
        Public ReadOnly Property AnalyzerScale() As IDailyQAData.AnalyzerScaleEnum Implements IDailyQAData.AnalyzerScale
            Get
                ' Any analyzer scale other than Low or High, including values added to
                ' CalAnalyzerScale later, falls through to NA.
                Select Case mAnalyzerScale
                    Case CalAnalyzerScale.Low
                        Return IDailyQAData.AnalyzerScaleEnum.LOW
                    Case CalAnalyzerScale.High
                        Return IDailyQAData.AnalyzerScaleEnum.HIGH
                    Case Else
                        Return IDailyQAData.AnalyzerScaleEnum.NA
                End Select
            End Get
        End Property

        ''' <summary>
        ''' True whenever a zero record was passed to the constructor, even if that record's fields
        ''' are empty.
        ''' </summary>
        Public ReadOnly Property HasZeroInjectionRecord As Boolean Implements IDailyQAData.HasZeroInjectionRecord
            Get
                Return mZeroScaleRecord IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasUpscaleInjectionRecord As Boolean Implements IDailyQAData.HasUpscaleInjectionRecord
            Get
                Return mUpscaleRecord IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The Calibration table's record ID of the level's injection (004 updates and deletes by
        ''' it); Nothing without a record.
        ''' </summary>
        Public ReadOnly Property Injection_RecordID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Integer?
            Get
                ' The ID is copied out of the record; without a record for the level the property
                ' is Nothing rather than 0.
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                If rec Is Nothing Then Return Nothing
                Return rec.RecordID
            End Get
        End Property

        ''' <summary>
        ''' Reads the record of the level; a missing record reads as Nothing (or False) and a
        ''' write to it is dropped with a warning.
        ''' </summary>
        Private Function RecordForWrite(ByVal injLvl As IDailyQAData.InjectionLevelEnum, ByVal what As String) As CalRecord
            ' Used only by setters, so reads of a missing level stay silent while writes raise a
            ' BDI-0602 warning. The caller still receives Nothing and must check it before
            ' assigning.
            Dim rec As CalRecord = FindInjectionRecord(injLvl)
            If rec Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0602", String.Format(
                    "Unable to set {0} for '{1}' injection level, record does not exist.", what, injLvl.ToString()))
            End If
            Return rec
        End Function

        ''' <summary>
        ''' Unlike the CID property above, this setter touches only the record of the given level,
        ''' so the two injections can end up with different CIDs.
        ''' </summary>
        Public Property Injection_CID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Injection_CID
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.CID)
            End Get
            Set(ByVal value As String)
                Dim rec As CalRecord = RecordForWrite(injLvl, "CID")
                If rec IsNot Nothing Then rec.CID = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing both when the record is missing and when its end time is unset.
        ''' </summary>
        Public Property Injection_EndTStamp(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Nullable(Of DateTime) Implements IDailyQAData.Injection_EndTStamp
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.InjEndTStamp)
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Dim rec As CalRecord = RecordForWrite(injLvl, "injection end time")
                If rec Is Nothing Then Return
                rec.InjEndTStamp = value
                ' A new end time can move the summary time later but never earlier. Example: with
                ' a summary time of 08:25, setting 08:40 raises it to 08:40; a later write of
                ' 08:30, or of Nothing, leaves it at 08:40.
                If value.HasValue AndAlso value.Value > mSummaryTime Then mSummaryTime = value.Value
            End Set
        End Property

        ''' <summary>
        ''' The drift is stored in the record as a Single, so a Decimal written here reads back
        ''' through Single precision and may differ in its low digits.
        ''' </summary>
        Public Property Injection_AllowableDrift(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Nullable(Of Decimal) Implements IDailyQAData.Injection_AllowableDrift
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                If rec Is Nothing OrElse Not rec.AllowableDrift.HasValue Then Return Nothing
                Return CDec(rec.AllowableDrift.Value)
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                Dim rec As CalRecord = RecordForWrite(injLvl, "allowable drift")
                ' A Nothing value converts to a Nothing Single?, clearing the stored drift instead
                ' of failing.
                If rec IsNot Nothing Then rec.AllowableDrift = CType(value, Single?)
            End Set
        End Property

        ''' <summary>
        ''' This and the flag properties after it read False when the level has no record, so a
        ''' missing injection can't be told from a cleared flag by reading alone.
        ''' </summary>
        Public Property Injection_AbsoluteDrift(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_AbsoluteDrift
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return rec IsNot Nothing AndAlso rec.AbsoluteDrift
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "absolute drift flag")
                If rec IsNot Nothing Then rec.AbsoluteDrift = value
            End Set
        End Property

        Public Property Injection_FailAbove(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailAbove
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return rec IsNot Nothing AndAlso rec.FailAbove
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "fail above flag")
                If rec IsNot Nothing Then rec.FailAbove = value
            End Set
        End Property

        Public Property Injection_FailBelow(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailBelow
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return rec IsNot Nothing AndAlso rec.FailBelow
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "fail below flag")
                If rec IsNot Nothing Then rec.FailBelow = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes only the FailOOC flag of the level's record; FailOOC5Day, below, is
        ''' kept separately on the same record.
        ''' </summary>
        Public Property Injection_FailOOC(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailOOC
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return rec IsNot Nothing AndAlso rec.FailOOC
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "fail OOC flag")
                If rec IsNot Nothing Then rec.FailOOC = value
            End Set
        End Property

        Public Property Injection_FailOOC5Day(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailOOC5Day
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return rec IsNot Nothing AndAlso rec.FailOOC5Day
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "fail OOC 5 day flag")
                If rec IsNot Nothing Then rec.FailOOC5Day = value
            End Set
        End Property

        Public Property Injection_FailExpired(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Boolean Implements IDailyQAData.Injection_FailExpired
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                ' CylinderExpired is nullable in the record; an unset value reads as False, just
                ' like a missing record.
                Return rec IsNot Nothing AndAlso rec.CylinderExpired.GetValueOrDefault
            End Get
            Set(ByVal value As Boolean)
                Dim rec As CalRecord = RecordForWrite(injLvl, "expired cylinder flag")
                ' The Boolean is widened to a nullable with a value, so once written the flag is
                ' never unset again through this property.
                If rec IsNot Nothing Then rec.CylinderExpired = value
            End Set
        End Property

        ''' <summary>
        ''' This and the cylinder properties after it read Nothing when the level has no record;
        ''' writes go to that level's record only.
        ''' </summary>
        Public Property Cylinder_ID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_ID
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.CylinderID)
            End Get
            Set(ByVal value As String)
                Dim rec As CalRecord = RecordForWrite(injLvl, "cylinder ID")
                If rec IsNot Nothing Then rec.CylinderID = value
            End Set
        End Property

        Public Property Cylinder_VendorID(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_VendorID
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.CylinderVendorID)
            End Get
            Set(ByVal value As String)
                Dim rec As CalRecord = RecordForWrite(injLvl, "cylinder vendor ID")
                If rec IsNot Nothing Then rec.CylinderVendorID = value
            End Set
        End Property

        Public Property Cylinder_GasTypeCode(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As String Implements IDailyQAData.Cylinder_GasTypeCode
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.CylinderGasTypeCode)
            End Get
            Set(ByVal value As String)
                Dim rec As CalRecord = RecordForWrite(injLvl, "cylinder gas type code")
                If rec IsNot Nothing Then rec.CylinderGasTypeCode = value
            End Set
        End Property

        ''' <summary>
        ''' The expiration date is passed through as is; it plays no part in the expired flag, which
        ''' is stored on its own.
        ''' </summary>
        Public Property Cylinder_Expiration(ByVal injLvl As IDailyQAData.InjectionLevelEnum) As Nullable(Of DateTime) Implements IDailyQAData.Cylinder_Expiration
            Get
                Dim rec As CalRecord = FindInjectionRecord(injLvl)
                Return If(rec Is Nothing, Nothing, rec.CylinderExpirationDate)
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Dim rec As CalRecord = RecordForWrite(injLvl, "cylinder expiration")
                ' A Nothing value clears the record's expiration date.
                If rec IsNot Nothing Then rec.CylinderExpirationDate = value
            End Set
        End Property

    End Class

End Class

End Namespace
