Option Strict On

Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

''' <summary>
''' Two functions build the types declared here. GetAERConfigurationDictionary asks the DI wrapper
''' for its AER records. It passes each record to AERConfigItemFromWrapper and files every accepted
''' item under its approval ID and then its station ID. The result is a nested dictionary: approval
''' ID to station dictionary, and station ID to AERStationConfiguration.
''' </summary>
Public Module AERConfigDefs

    ''' <summary>
    ''' Holds one configuration entry, with two parallel sets of fields: interval reporting and
    ''' availability reporting. The accessors take a ReportingTypeEnum to choose between them. It is
    ''' only filled in by AERConfigItemFromWrapper.
    ''' </summary>
    Public Class AERConfigItem
        ''' <summary>
        ''' Set as the last step of AERConfigItemFromWrapper, after every check has passed, so any
        ''' item that function returns refers back to the record it was parsed from.
        ''' </summary>
        Friend mConfigRecord As AER2RecordWrapper
        ''' <summary>
        ''' Copied straight from the record without validation. GetAERConfigurationDictionary uses
        ''' it as the outer dictionary key.
        ''' </summary>
        Friend mApprovalID As Integer
        ''' <summary>
        ''' Copied straight from the record. GetAERConfigurationDictionary uses it as the inner
        ''' dictionary key, so items with the same approval and station share one
        ''' AERStationConfiguration.
        ''' </summary>
        Friend mStationID As Integer
        ''' <summary>
        ''' Holds a member that was found by name and was not HH or EOF.
        ''' GetAERConfigurationDictionary stores only SS and RD items.
        ''' </summary>
        Friend mRecordType As TransactionTypeEnum

        ''' <summary>
        ''' Friend, so code outside this assembly cannot create items. Every field keeps its type
        ''' default (0, False, Nothing) until AERConfigItemFromWrapper assigns it.
        ''' </summary>
        Friend Sub New()

        End Sub

        Public ReadOnly Property ApprovalID As Integer
            Get
                Return Me.mApprovalID
            End Get
        End Property

        Public ReadOnly Property StationID As Integer
            Get
                Return Me.mStationID
            End Get
        End Property

        Public ReadOnly Property RecordType As TransactionTypeEnum
            Get
                Return Me.mRecordType
            End Get
        End Property

        ''' <summary>
        ''' The members take their default values, 0 and 1. Every accessor below tests only for
        ''' AvailabilityReporting, so any other value, including an out-of-range integer cast to
        ''' this enum, returns the interval field.
        ''' </summary>
        Public Enum ReportingTypeEnum
            IntervalReporting
            AvailabilityReporting
        End Enum

        Public ReadOnly Property ReportsAvailability As Boolean
            Get
                ' This is True only when an availability VMV code was supplied. Otherwise the
                ' availability fields hold placeholder defaults.
                Return Me.mAvailVMVCode.HasValue
            End Get
        End Property

        'interval reporting fields
        Friend mVMVCode As AERTable2VMVEnum
        ''' <summary>
        ''' Always a PID that Param_DoesExist accepted, because a missing or undefined report PID
        ''' rejects the whole record.
        ''' </summary>
        Friend mPID As Integer
        ''' <summary>
        ''' Set from Param_IsDBDataIO on the report PID. Three things depend on it: whether an empty
        ''' CeDAR interval string rejects the record, whether AEREDITPID is ignored, and
        ''' UseShortTermData.
        ''' </summary>
        Friend mPIDIsDBIO As Boolean
        ''' <summary>
        ''' Derived from the interval code, not the duration code, through
        ''' Table3EnumToCeDARInterval. UseShortTermData compares it against "1m".
        ''' </summary>
        Friend mCedarIntervalDef As String
        ''' <summary>
        ''' Filled only from an MCPID piece in the Extra field that parses and exists. Otherwise it
        ''' stays 0.
        ''' </summary>
        Friend mMCPID As Integer

        'availability fields
        Friend mAvailVMVCode As Nullable(Of AERTable2VMVEnum)
        ''' <summary>
        ''' Stays 0 when availability is reported but no availability PID was given, or the given
        ''' PID does not exist. The record is still accepted in both cases.
        ''' </summary>
        Friend mAvailPID As Integer
        ''' <summary>
        ''' Stays False whenever mAvailPID is 0. In that case the availability check for an empty
        ''' CeDAR interval string is skipped.
        ''' </summary>
        Friend mAvailPIDIsDBIO As Boolean
        ''' <summary>
        ''' Empty in the placeholder branch. Otherwise it is derived from the availability interval
        ''' code.
        ''' </summary>
        Friend mAvailCedarIntervalDef As String

        Public Function VMVCode(ByVal t As ReportingTypeEnum) As Integer
            If t = ReportingTypeEnum.AvailabilityReporting Then
                ' Returns 0 when there is no availability code, so check ReportsAvailability
                ' first.
                Return CInt(Me.mAvailVMVCode.GetValueOrDefault)
            Else
                ' CInt gives the underlying numeric value of the enum member, not an index.
                Return CInt(Me.mVMVCode)
            End If
        End Function

        ''' <summary>
        ''' Like every paired accessor below, this only selects between two fields filled by
        ''' AERConfigItemFromWrapper. No value is computed here.
        ''' </summary>
        Public Function PID(ByVal t As ReportingTypeEnum) As Integer
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailPID
            Else
                Return Me.mPID
            End If
        End Function

        Public Function PIDIsDBIO(ByVal t As ReportingTypeEnum) As Boolean
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailPIDIsDBIO
            Else
                Return Me.mPIDIsDBIO
            End If
        End Function

        Public Function CedarIntervalDefinition(ByVal t As ReportingTypeEnum) As String
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailCedarIntervalDef
            Else
                Return Me.mCedarIntervalDef
            End If
        End Function

        Public Function MCPID(ByVal t As ReportingTypeEnum) As Integer
            If t = ReportingTypeEnum.AvailabilityReporting Then
                ' There is no availability counterpart for this PID, so the availability side
                ' always returns 0.
                Return 0
            Else
                Return Me.mMCPID
            End If
        End Function

        'Sampling codes

        'interval reporting fields
        Friend mDuration As AERTable3Enum
        ''' <summary>
        ''' Falls back to HR_1 (MIN_1 before any sampling code for SS) when no INTERVAL piece is
        ''' present. An unrecognized code becomes HR_1 for every record type.
        ''' </summary>
        Friend mInterval As AERTable3Enum
        ''' <summary>
        ''' AVG by default, TOT when the unit is kg, g or t, and overridden by a recognized
        ''' READINGTYPE piece.
        ''' </summary>
        Friend mReadingType As AERTable7Enum
        ''' <summary>
        ''' Fixed to percent for SS records. Other record types take it from
        ''' UnitCodeFromTable2VMVCode, and a Nothing result there rejects the record.
        ''' </summary>
        Friend mUnit As AERTable4Enum
        ''' <summary>
        ''' CEM for SS records, otherwise taken from MethodCodeFromTable2VMVCode. It cannot be
        ''' changed through sampling codes.
        ''' </summary>
        Friend mMethod As AERTable5Enum
        ''' <summary>
        ''' 0 for SS records, otherwise taken from VariableCodeFromTable2VMVCode. Sampling codes
        ''' never change it.
        ''' </summary>
        Friend mParameter As Integer

        'availability fields
        Friend mAvailDuration As AERTable3Enum
        ''' <summary>
        ''' Placeholder items hold MON_1 here, so callers must check ReportsAvailability before
        ''' trusting it. IntervalsReported does exactly that.
        ''' </summary>
        Friend mAvailInterval As AERTable3Enum
        Friend mAvailReadingType As AERTable7Enum
        Friend mAvailUnit As AERTable4Enum
        Friend mAvailMethod As AERTable5Enum
        ''' <summary>
        ''' 0 in the placeholder branch, otherwise taken from VariableCodeFromTable2VMVCode applied
        ''' to the availability VMV code.
        ''' </summary>
        Friend mAvailParameter As Integer

        Public Function Duration(ByVal t As ReportingTypeEnum) As AERTable3Enum
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailDuration
            Else
                Return Me.mDuration
            End If
        End Function

        Public Function Interval(ByVal t As ReportingTypeEnum) As AERTable3Enum
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailInterval
            Else
                Return Me.mInterval
            End If
        End Function

        Public Function ReadingType(ByVal t As ReportingTypeEnum) As AERTable7Enum
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailReadingType
            Else
                Return Me.mReadingType
            End If
        End Function

        Public Function UnitsOfMeasurement(ByVal t As ReportingTypeEnum) As AERTable4Enum
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailUnit
            Else
                Return Me.mUnit
            End If
        End Function

        Public Function Method(ByVal t As ReportingTypeEnum) As AERTable5Enum
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailMethod
            Else
                Return Me.mMethod
            End If
        End Function

        Public Function Parameter(ByVal t As ReportingTypeEnum) As Integer
            If t = ReportingTypeEnum.AvailabilityReporting Then
                Return Me.mAvailParameter
            Else
                Return Me.mParameter
            End If
        End Function

        ''' <summary>
        ''' Nonzero only when a DOWNTIMEPID piece names an existing PID that appears in the
        ''' SC_DecimalBinary list and has SPEC_PID_REP_TYPE 4.
        ''' </summary>
        Friend mDowntimePID As Integer
        ''' <summary>
        ''' Nonzero only when an EXCEEDANCEPID piece passes the same checks with SPEC_PID_REP_TYPE
        ''' 3.
        ''' </summary>
        Friend mExceedPID As Integer
        ''' <summary>
        ''' Nonzero only when the report PID is not DBDataIO and the AEREDITPID piece names an
        ''' existing DBDataIO PID.
        ''' </summary>
        Friend mAEREditPID As Integer

        Public ReadOnly Property DowntimePID As Integer
            Get
                Return Me.mDowntimePID
            End Get
        End Property

        Public ReadOnly Property ExceedancePID As Integer
            Get
                Return Me.mExceedPID
            End Get
        End Property

        Public ReadOnly Property AEREditPID As Integer
            Get
                Return Me.mAEREditPID
            End Get
        End Property

        ''' <summary>
        ''' True only when the accepted downtime PID's SPEC_PID_SOURCE_ID equals the report PID. It
        ''' is never True while mDowntimePID is 0.
        ''' </summary>
        Friend mDowntimeUsesPID As Boolean
        ''' <summary>
        ''' Follows the same rule as mDowntimeUsesPID, applied to the accepted exceedance PID.
        ''' </summary>
        Friend mExceedUsesPID As Boolean

        Public ReadOnly Property DowntimeCanBeInXValue As Boolean
            Get
                Return Me.mDowntimeUsesPID
            End Get
        End Property

        Public ReadOnly Property ExceedanceCanBeInXValue As Boolean
            Get
                Return Me.mExceedUsesPID
            End Get
        End Property

        ''' <summary>
        ''' Example: an RD item whose interval code maps to "1m" and whose report PID is DBDataIO
        ''' returns True. The same item with a non-DBDataIO report PID returns False, whatever its
        ''' availability fields hold.
        ''' </summary>
        Public ReadOnly Property UseShortTermData As Boolean
            Get
                ' This looks at the interval-reporting fields only.
                Return (Me.mCedarIntervalDef = "1m" AndAlso Me.mPIDIsDBIO)
            End Get
        End Property

        'SpecialDateTimeParameters
        Friend mCTPStartDateTime As Nullable(Of Date)
        ''' <summary>
        ''' Each of these eight dates is Nothing unless the matching key appears in the Extra field
        ''' with a value that IsDate accepts. Start and end are set independently, and their order
        ''' is not checked.
        ''' </summary>
        Friend mCTPEndDateTime As Nullable(Of Date)
        Friend mOTPStartDateTime As Nullable(Of Date)
        Friend mOTPEndDateTime As Nullable(Of Date)
        Friend mPCPStartDateTime As Nullable(Of Date)
        Friend mPCPEndDateTime As Nullable(Of Date)
        Friend mCOMStartDateTime As Nullable(Of Date)
        Friend mCOMEndDateTime As Nullable(Of Date)

        Public ReadOnly Property CTPStartDateTime As Nullable(Of Date)
            Get
                Return Me.mCTPStartDateTime
            End Get
        End Property

        Public ReadOnly Property CTPEndDateTime As Nullable(Of Date)
            Get
                Return Me.mCTPEndDateTime
            End Get
        End Property

        Public ReadOnly Property OTPStartDateTime As Nullable(Of Date)
            Get
                Return Me.mOTPStartDateTime
            End Get
        End Property

        Public ReadOnly Property OTPEndDateTime As Nullable(Of Date)
            Get
                Return Me.mOTPEndDateTime
            End Get
        End Property

        Public ReadOnly Property PCPStartDateTime As Nullable(Of Date)
            Get
                Return Me.mPCPStartDateTime
            End Get
        End Property

        Public ReadOnly Property PCPEndDateTime As Nullable(Of Date)
            Get
                Return Me.mPCPEndDateTime
            End Get
        End Property

        Public ReadOnly Property COMStartDateTime As Nullable(Of Date)
            Get
                Return Me.mCOMStartDateTime
            End Get
        End Property

        Public ReadOnly Property COMEndDateTime As Nullable(Of Date)
            Get
                Return Me.mCOMEndDateTime
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Holds at most one Station Status item and any number of Report Detail items for one station.
    ''' </summary>
    Public Class AERStationConfiguration

        ''' <summary>
        ''' Friend, so station entries come from GetAERConfigurationDictionary or other code in this
        ''' assembly. They start with no SS item and an empty RD list.
        ''' </summary>
        Friend Sub New()

        End Sub

        ''' <summary>
        ''' This stays Nothing when the station has no SS record.
        ''' </summary>
        Private mSSConfigDef As AERConfigItem = Nothing
        ''' <summary>
        ''' The setter replaces any existing item. GetAERConfigurationDictionary only assigns it
        ''' while it is still Nothing.
        ''' </summary>
        Public Property StationStatusDefinition As AERConfigItem
            Get
                Return Me.mSSConfigDef
            End Get
            Set(ByVal value As AERConfigItem)
                Me.mSSConfigDef = value
            End Set
        End Property

        Private mRDConfigDefs As New List(Of AERConfigItem)
        ''' <summary>
        ''' Returns the stored list itself, so adding or removing through it changes this station's
        ''' configuration. There is no setter, so the list is never Nothing.
        ''' </summary>
        Public ReadOnly Property ReportDetailDefinitions As List(Of AERConfigItem)
            Get
                Return Me.mRDConfigDefs
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list each call holding the distinct intervals of all RD items, in
        ''' ascending numeric enum order. For example, intervals with values 3, 1, 3 give [1, 3].
        ''' Availability intervals are included only for items that report availability.
        ''' </summary>
        Public ReadOnly Property IntervalsReported As List(Of AERTable3Enum)
            Get
                ' Built by sorted insertion. Example: an RD item with interval 5 and availability
                ' interval 2 gives [5], then [2, 5]. A second item with interval 4 scans to index
                ' 1 (4 < 5) and gives [2, 4, 5].
                Dim rtnList As New List(Of AERTable3Enum)

                For Each rd As AERConfigItem In Me.mRDConfigDefs
                    ' Contains skips duplicates before the scan, so each enum value appears at
                    ' most once however many RD items share it.
                    If Not rtnList.Contains(rd.Interval(AERConfigItem.ReportingTypeEnum.IntervalReporting)) Then
                        ' If no larger value is found, the interval is appended at the end.
                        Dim insertInd As Integer = rtnList.Count
                        ' The scan finds the first stored value larger than the new one and
                        ' inserts before it, which keeps the list ascending. With an empty list
                        ' the loop body never runs and the value goes at index 0.
                        For Lp As Integer = 0 To rtnList.Count - 1
                            If CInt(rd.Interval(AERConfigItem.ReportingTypeEnum.IntervalReporting)) < CInt(rtnList(Lp)) Then
                                insertInd = Lp
                                Exit For
                            End If
                        Next Lp
                        rtnList.Insert(insertInd, rd.Interval(AERConfigItem.ReportingTypeEnum.IntervalReporting))
                    End If

                    ' ReportsAvailability guards this step, so the MON_1 placeholder of an item
                    ' without availability never enters the list. The SS item is never consulted
                    ' here.
                    If rd.ReportsAvailability AndAlso Not rtnList.Contains(rd.Interval(AERConfigItem.ReportingTypeEnum.AvailabilityReporting)) Then
                        Dim insertInd As Integer = rtnList.Count
                        For Lp As Integer = 0 To rtnList.Count - 1
                            If CInt(rd.Interval(AERConfigItem.ReportingTypeEnum.AvailabilityReporting)) < CInt(rtnList(Lp)) Then
                                insertInd = Lp
                                Exit For
                            End If
                        Next Lp
                        rtnList.Insert(insertInd, rd.Interval(AERConfigItem.ReportingTypeEnum.AvailabilityReporting))
                    End If
                Next
                Return rtnList
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Maps station ID to station configuration. Reading a missing key throws, as Dictionary.Item
    ''' does, and setting a key adds or replaces it.
    ''' </summary>
    Public Class AERApprovalConfigurationDictionary
        Inherits Dictionary(Of Integer, AERStationConfiguration)

        ''' <summary>
        ''' Reading and writing both go through the base Item. GetAERConfigurationDictionary calls
        ''' Item, Add and ContainsKey on the base directly rather than this indexer.
        ''' </summary>
        Public Default Overloads Property StationConfiguration(ByVal stationID As Integer) As AERStationConfiguration
            Get
                Return MyBase.Item(stationID)
            End Get
            Set(ByVal value As AERStationConfiguration)
                MyBase.Item(stationID) = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the dictionary's live value collection, so it reflects later adds and removes.
        ''' Changing the dictionary while enumerating it makes the enumeration throw.
        ''' </summary>
        Public ReadOnly Property Stations As Dictionary(Of Integer, AERStationConfiguration).ValueCollection
            Get
                Return MyBase.Values
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Maps approval ID to that approval's station dictionary.
    ''' </summary>
    Public Class AERConfigurationDictionary
        Inherits Dictionary(Of Integer, AERApprovalConfigurationDictionary)

        ''' <summary>
        ''' Reading an approval ID that was never added throws, as with the station dictionary.
        ''' Callers check ContainsKey first, as GetAERConfigurationDictionary does.
        ''' </summary>
        Public Default Overloads Property ApprovalConfiguration(ByVal approvalID As Integer) As AERApprovalConfigurationDictionary
            Get
                Return MyBase.Item(approvalID)
            End Get
            Set(ByVal value As AERApprovalConfigurationDictionary)
                MyBase.Item(approvalID) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Converts one raw record into a validated item. It logs and returns Nothing on any rejecting
    ''' problem, while recoverable problems log a Comment and fall back to defaults.
    ''' </summary>
    Public Function AERConfigItemFromWrapper(ByVal di As DIWrapper, ByVal rec As AER2RecordWrapper) As AERConfigItem

        ' Both Nothing tests are evaluated. Either one being Nothing ends the conversion before
        ' any field is read.
        If di Is Nothing Or rec Is Nothing Then
            RaiseMessage(SeverityLevel.Error, "AER-0028", "Unable to convert AER2RecordWrapper.")
            Return Nothing
        End If

        ' The item is filled step by step and returned only at the end. Every early Return Nothing
        ' discards it, so a partly filled item never escapes.
        Dim rtnItem As New AERConfigItem
        rtnItem.mApprovalID = rec.ApprovalID
        rtnItem.mStationID = rec.StationID

        ' The record type is trimmed and uppercased before lookup. Enum.IsDefined with a string
        ' matches member names case-sensitively, so only uppercase member names can match.
        Dim temp As String = rec.RecordType.Trim.ToUpper
        Dim rt As TransactionTypeEnum
        ' Example: " rd " becomes "RD" and matches the RD member. A value like "R D" or any name
        ' not in the enum is rejected with AER-030.
        If System.Enum.IsDefined(GetType(TransactionTypeEnum), temp) Then
            ' Parse cannot fail here, because IsDefined has just confirmed the exact name.
            rt = CType([Enum].Parse(GetType(TransactionTypeEnum), temp), TransactionTypeEnum)
            ' HH and EOF are valid enum members but are rejected as configuration record
            ' types.
            If rt = TransactionTypeEnum.HH OrElse rt = TransactionTypeEnum.EOF Then
                RaiseMessage(SeverityLevel.Warning, "AER-0029", String.Format("Record type {0} is not a configurable type.", temp))
                Return Nothing
            End If
            rtnItem.mRecordType = rt
        Else
            RaiseMessage(SeverityLevel.Warning, "AER-030", String.Format("{0} is not a valid record type.", temp))
            Return Nothing
        End If

        'vmv code
        If rec.ReportVMVCode.HasValue Then
            ' The numeric value must equal a defined member. An undefined number rejects the
            ' record instead of being cast to an unnamed enum value.
            If Not System.Enum.IsDefined(GetType(AERReportDefs.AERTable2VMVEnum), rec.ReportVMVCode.Value) Then
                RaiseMessage(SeverityLevel.Warning, "AER-0031", String.Format("{0} is not a recognized VMV Code.", rec.ReportVMVCode.Value))
                Return Nothing
            End If
            ' The record-type check must already have run, because the next test needs mRecordType
            ' to allow the zero code only for SS.
            rtnItem.mVMVCode = CType(rec.ReportVMVCode.Value, AERTable2VMVEnum)

            ' VMV code 0 is accepted only on Station Status records.
            If rtnItem.mVMVCode = AERTable2VMVEnum.Unknown AndAlso rtnItem.mRecordType <> TransactionTypeEnum.SS Then
                RaiseMessage(SeverityLevel.Warning, "AER-0032", String.Format("VMV Code {0} is only allowed for Station Status (SS) records.", CInt(rtnItem.mVMVCode)))
                Return Nothing
            End If
        Else
            RaiseMessage(SeverityLevel.Warning, "AER-0033", "VMV Code has not been supplied.")
            Return Nothing
        End If

        'pid
        If rec.ReportPID.HasValue Then
            ' An undefined report PID rejects the record. The availability PID below only logs a
            ' Comment for the same problem.
            If Not di.Param_DoesExist(rec.ReportPID.Value) Then
                RaiseMessage(SeverityLevel.Warning, "AER-0034", String.Format("PID {0} is not defined.", PIDToStr(rec.ReportPID.Value)))
                Return Nothing
            End If
            rtnItem.mPID = rec.ReportPID.Value
            ' This flag decides whether a CeDAR interval string is required below and whether an
            ' AER Edit PID is allowed.
            rtnItem.mPIDIsDBIO = di.Param_IsDBDataIO(rec.ReportPID.Value)
        Else
            RaiseMessage(SeverityLevel.Warning, "AER-0035", "Report PID has not been supplied.")
            Return Nothing
        End If

        'sampling codes
        Dim table3Dur As Nullable(Of AERTable3Enum) = AERTable3Enum.HR_1
        ' Defaults for non-SS records before any sampling code: duration and interval HR_1 and
        ' reading type AVG. Unit, method and parameter come from the VMV code mapping.
        Dim table3Int As Nullable(Of AERTable3Enum) = AERTable3Enum.HR_1
        Dim table7ReadType As Nullable(Of AERTable7Enum) = AERTable7Enum.AVG
        Dim table4Unit As Nullable(Of AERTable4Enum) = Nothing
        ' SS records get fixed sampling values (1 minute, percent, CEM, parameter 0) instead of
        ' values derived from the VMV code.
        If rtnItem.mRecordType = TransactionTypeEnum.SS Then
            table3Dur = AERTable3Enum.MIN_1
            table3Int = AERTable3Enum.MIN_1
        End If
        ' Because the VMV mapping is bypassed for SS, an SS record with a code that has no unit
        ' mapping is still accepted.
        If rtnItem.mRecordType = TransactionTypeEnum.SS Then
            table4Unit = AERTable4Enum.percent
        Else
            table4Unit = UnitCodeFromTable2VMVCode(rtnItem.mVMVCode)
        End If
        ' Example: a non-SS record whose VMV code maps to g gets TOT here. A later READINGTYPE=AVG
        ' sampling piece can still set it back to AVG.
        If Not table4Unit.HasValue Then
            RaiseMessage(SeverityLevel.Warning, "AER-0036", String.Format("Unable to determine units of measurement for VMV code {0}.", CInt(rtnItem.mVMVCode)))
            Return Nothing
        Else
            ' Mass units (kg, g, t) change the default reading type from AVG to TOT.
            Select Case table4Unit.Value
                Case AERTable4Enum.kg, AERTable4Enum.g, AERTable4Enum.t
                    table7ReadType = AERTable7Enum.TOT
            End Select
        End If
        Dim table5Method As Nullable(Of AERTable5Enum) = Nothing
        If rtnItem.mRecordType = TransactionTypeEnum.SS Then
            table5Method = AERTable5Enum.CEM
        Else
            ' Like the unit lookup, a Nothing result from this mapping rejects the record. A
            ' Warning is logged, not a Comment.
            table5Method = MethodCodeFromTable2VMVCode(rtnItem.mVMVCode)
        End If
        If Not table5Method.HasValue Then
            RaiseMessage(SeverityLevel.Warning, "AER-0037", String.Format("Unable to determine method code for VMV code {0}.", CInt(rtnItem.mVMVCode)))
            Return Nothing
        End If
        Dim table3Var As Nullable(Of Integer) = Nothing
        If rtnItem.mRecordType = TransactionTypeEnum.SS Then
            table3Var = 0
        Else
            ' The parameter code likewise comes from the VMV code for non-SS records only.
            table3Var = VariableCodeFromTable2VMVCode(rtnItem.mVMVCode)
        End If
        If Not table3Var.HasValue Then
            RaiseMessage(SeverityLevel.Warning, "AER-0038", String.Format("Unable to determine Parameter/Variable code for VMV code {0}.", CInt(rtnItem.mVMVCode)))
            Return Nothing
        End If
        ' Sampling codes are semicolon-separated KEY=VALUE pieces, uppercased first. Each piece is
        ' tested for DURATION, then INTERVAL, then READINGTYPE by substring, and only the first
        ' match applies. Pieces with none of these keys are ignored, and a later piece overrides
        ' an earlier one for the same key.
        If Not String.IsNullOrEmpty(rec.ReportSamplingCodes) Then
            ' Example: "Duration=X; readingtype=tot" becomes the pieces "DURATION=X" and
            ' "READINGTYPE=TOT", which reduce to "X" and "TOT". Empty pieces, such as one after a
            ' trailing ";", match no key and are skipped.
            Dim pieces() As String = Split(rec.ReportSamplingCodes.ToUpper, ";")
            For Lp As Integer = 0 To pieces.Length - 1
                temp = pieces(Lp).Trim
                If temp.Contains("DURATION") Then
                    ' Every occurrence of the key and every "=" is removed, not just the leading
                    ' "KEY=". "DURATION = X" therefore reduces to "X".
                    temp = temp.Replace("DURATION", "").Replace("=", "").Trim
                    table3Dur = Table3EnumFromString(temp)
                    If Not table3Dur.HasValue Then
                        ' An unrecognized duration or interval falls back to HR_1 and logs only a
                        ' Comment. This applies even to SS records, whose default was MIN_1. An
                        ' unrecognized reading type keeps the value it already had.
                        RaiseMessage(SeverityLevel.Comment, "AER-0039", String.Format("{0} is not a recognized duration code.", temp))
                        table3Dur = AERTable3Enum.HR_1
                    End If
                ElseIf temp.Contains("INTERVAL") Then
                    temp = temp.Replace("INTERVAL", "").Replace("=", "").Trim
                    table3Int = Table3EnumFromString(temp)
                    If Not table3Int.HasValue Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0040", String.Format("{0} is not a recognized interval code.", temp))
                        table3Int = AERTable3Enum.HR_1
                    End If
                ElseIf temp.Contains("READINGTYPE") Then
                    temp = temp.Replace("READINGTYPE", "").Replace("=", "").Trim
                    ' Matching is by member name. Because the text was uppercased, "tot" becomes
                    ' "TOT" and matches the TOT member, while a member whose name has lowercase
                    ' letters could never match.
                    If Not System.Enum.IsDefined(GetType(AERReportDefs.AERTable7Enum), temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0041", String.Format("{0} is not a recognized interval code.", temp))
                    Else
                        table7ReadType = CType([Enum].Parse(GetType(AERReportDefs.AERTable7Enum), temp), AERReportDefs.AERTable7Enum)
                    End If
                End If
            Next Lp
        End If

        ' Every Nullable here holds a value at this point: each was given a default, and each
        ' failed lookup either falls back or has already returned.
        rtnItem.mDuration = table3Dur.Value
        rtnItem.mInterval = table3Int.Value
        rtnItem.mUnit = table4Unit.Value
        rtnItem.mReadingType = table7ReadType.Value
        rtnItem.mMethod = table5Method.Value
        ' After these assignments the interval-side fields are final. Only the CeDAR string check
        ' below can still reject the record.
        rtnItem.mParameter = table3Var.Value

        ' The CeDAR interval string comes from the interval code, not the duration. It may be
        ' empty, but only when the report PID is not a DBDataIO PID.
        rtnItem.mCedarIntervalDef = Table3EnumToCeDARInterval(table3Int.Value)
        ' Example: a DBDataIO report PID whose interval code has no CeDAR mapping rejects the
        ' record with AER-0042. The same interval with a non-DBDataIO PID is accepted with an
        ' empty string.
        If rtnItem.mPIDIsDBIO AndAlso String.IsNullOrEmpty(rtnItem.mCedarIntervalDef) Then
            RaiseMessage(SeverityLevel.Error, "AER-0042", "Unable to determine CeDAR interval string for databased parameter.")
            Return Nothing
        End If

        '*********************************
        'availability values
        '*********************************
        If rec.AvailVMVCode.HasValue Then
            ' Unlike the report VMV code, no record-type restriction is applied here. Any defined
            ' member is accepted for availability.
            If Not System.Enum.IsDefined(GetType(AERReportDefs.AERTable2VMVEnum), rec.AvailVMVCode.Value) Then
                RaiseMessage(SeverityLevel.Warning, "AER-0043", String.Format("{0} is not a recognized VMV Code.", rec.AvailVMVCode.Value))
                Return Nothing
            End If
            rtnItem.mAvailVMVCode = CType(rec.AvailVMVCode.Value, AERTable2VMVEnum)
        Else
            ' Nothing here makes ReportsAvailability False and sends the code to the placeholder
            ' branch below.
            rtnItem.mAvailVMVCode = Nothing
        End If


        If rtnItem.mAvailVMVCode.HasValue Then

            'pid
            If rec.AvailPID.HasValue Then
                If Not di.Param_DoesExist(rec.AvailPID.Value) Then
                    RaiseMessage(SeverityLevel.Comment, "AER-0044", String.Format("PID {0} is not defined.", PIDToStr(rec.AvailPID.Value)))
                    rtnItem.mAvailPID = 0
                Else
                    rtnItem.mAvailPID = rec.AvailPID.Value
                    rtnItem.mAvailPIDIsDBIO = di.Param_IsDBDataIO(rec.AvailPID.Value)
                End If
            End If

            'sampling codes
            table3Dur = AERTable3Enum.MON_1
            ' Availability always starts from MON_1, percent and CML. The unit is never derived
            ' from the VMV code, so the mass-unit switch to TOT cannot happen on this side.
            table3Int = AERTable3Enum.MON_1
            table4Unit = AERTable4Enum.percent
            table7ReadType = AERTable7Enum.CML

            ' GetValueOrDefault returns the real code here, because this block runs only when
            ' mAvailVMVCode has a value.
            table5Method = MethodCodeFromTable2VMVCode(rtnItem.mAvailVMVCode.GetValueOrDefault)
            If Not table5Method.HasValue Then
                RaiseMessage(SeverityLevel.Warning, "AER-0045", String.Format("Unable to determine method code for VMV code {0}.", CInt(rtnItem.mAvailVMVCode.GetValueOrDefault)))
                Return Nothing
            End If

            table3Var = VariableCodeFromTable2VMVCode(rtnItem.mAvailVMVCode.GetValueOrDefault)
            If Not table3Var.HasValue Then
                RaiseMessage(SeverityLevel.Warning, "AER-0046", String.Format("Unable to determine Parameter/Variable code for VMV code {0}.", CInt(rtnItem.mAvailVMVCode.GetValueOrDefault)))
                Return Nothing
            End If
            If Not String.IsNullOrEmpty(rec.AvailSamplingCodes) Then
                ' Parsed by the same rules as the report sampling codes. Unrecognized durations
                ' and intervals fall back to MON_1 instead of HR_1.
                Dim pieces() As String = Split(rec.AvailSamplingCodes.ToUpper, ";")
                For Lp As Integer = 0 To pieces.Length - 1
                    temp = pieces(Lp).Trim
                    If temp.Contains("DURATION") Then
                        temp = temp.Replace("DURATION", "").Replace("=", "").Trim
                        table3Dur = Table3EnumFromString(temp)
                        If Not table3Dur.HasValue Then
                            RaiseMessage(SeverityLevel.Comment, "AER-0047", String.Format("{0} is not a recognized duration code.", temp))
                            table3Dur = AERTable3Enum.MON_1
                        End If
                    ElseIf temp.Contains("INTERVAL") Then
                        temp = temp.Replace("INTERVAL", "").Replace("=", "").Trim
                        table3Int = Table3EnumFromString(temp)
                        If Not table3Int.HasValue Then
                            RaiseMessage(SeverityLevel.Comment, "AER-0048", String.Format("{0} is not a recognized interval code.", temp))
                            table3Int = AERTable3Enum.MON_1
                        End If
                    ElseIf temp.Contains("READINGTYPE") Then
                        temp = temp.Replace("READINGTYPE", "").Replace("=", "").Trim
                        If Not System.Enum.IsDefined(GetType(AERReportDefs.AERTable7Enum), temp) Then
                            RaiseMessage(SeverityLevel.Comment, "AER-0049", String.Format("{0} is not a recognized interval code.", temp))
                        Else
                            table7ReadType = CType([Enum].Parse(GetType(AERReportDefs.AERTable7Enum), temp), AERReportDefs.AERTable7Enum)
                        End If
                    End If
                Next Lp
            End If

            ' Each Nullable has a value here, for the same reason as on the interval side.
            rtnItem.mAvailDuration = table3Dur.Value
            rtnItem.mAvailInterval = table3Int.Value
            rtnItem.mAvailUnit = table4Unit.Value
            rtnItem.mAvailReadingType = table7ReadType.Value
            rtnItem.mAvailMethod = table5Method.Value
            rtnItem.mAvailParameter = table3Var.Value
            rtnItem.mAvailCedarIntervalDef = Table3EnumToCeDARInterval(table3Int.Value)
            ' Only a valid DBDataIO availability PID can trigger this rejection. A missing or
            ' undefined availability PID leaves mAvailPIDIsDBIO False.
            If rtnItem.mAvailPIDIsDBIO AndAlso String.IsNullOrEmpty(rtnItem.mAvailCedarIntervalDef) Then
                RaiseMessage(SeverityLevel.Error, "AER-0050", "Unable to determine CeDAR interval string for databased parameter.")
                Return Nothing
            End If
        Else
            ' These placeholders keep the availability accessors well defined when
            ' ReportsAvailability is False.
            rtnItem.mAvailPID = 0
            rtnItem.mAvailPIDIsDBIO = False
            rtnItem.mAvailDuration = AERTable3Enum.MON_1
            rtnItem.mAvailInterval = AERTable3Enum.MON_1
            rtnItem.mAvailUnit = AERTable4Enum.percent
            rtnItem.mAvailReadingType = AERTable7Enum.CML
            ' The parsed path always takes the method from the VMV code mapping. Calc_Avail is
            ' therefore set only for items without availability.
            rtnItem.mAvailMethod = AERTable5Enum.Calc_Avail
            rtnItem.mAvailParameter = 0
            rtnItem.mAvailCedarIntervalDef = ""
        End If

        ' The extra-field results start at 0, Nothing or False and are copied to the item only
        ' after all pieces have been parsed.
        Dim tDowntimePID As Integer = 0
        Dim tDowntimeXValue As Boolean = False
        Dim tExceedancePID As Integer = 0
        Dim tExceedanceXValue As Boolean = False
        Dim tMCPID As Integer = 0
        Dim tAEREditPID As Integer = 0
        Dim tCTP_Start As Nullable(Of Date) = Nothing
        Dim tCTP_End As Nullable(Of Date) = Nothing
        Dim tOTP_Start As Nullable(Of Date) = Nothing
        Dim tOTP_End As Nullable(Of Date) = Nothing
        Dim tPCP_Start As Nullable(Of Date) = Nothing
        Dim tPCP_End As Nullable(Of Date) = Nothing
        Dim tCOM_Start As Nullable(Of Date) = Nothing
        Dim tCOM_End As Nullable(Of Date) = Nothing

        'extra fields
        If Not String.IsNullOrEmpty(rec.Extra) Then
            ' Keys are tested by substring in a fixed order: MCPID, DOWNTIMEPID, EXCEEDANCEPID,
            ' AEREDITPID, then the eight date keys. The first matching key handles the piece, and
            ' pieces with no known key are ignored silently.
            Dim pieces() As String = Split(rec.Extra.ToUpper, ";")
            ' Holds the PID parsed from the current piece. The PID branches reassign it before
            ' reading it.
            Dim tempParam As Integer = 0
            For Each piece As String In pieces
                temp = piece.Trim

                If temp.Contains("MCPID") Then
                    temp = temp.Replace("MCPID", "").Replace("=", "").Trim
                    ' A result of 0 is treated as an unparseable PID.
                    tempParam = StrToPID(temp, True)
                    ' A PID piece that fails to parse or names a missing PID only logs a Comment.
                    ' The matching result variable is left unchanged.
                    If tempParam = 0 Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0051", String.Format("Unable to parse '{0}' into a PID.", temp))
                    ElseIf Not di.Param_DoesExist(tempParam) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0052", String.Format("PID {0} does not exist.", PIDToStr(tempParam)))
                    Else
                        ' Only a parsed, existing PID is kept. A later valid MCPID piece replaces
                        ' an earlier one.
                        tMCPID = tempParam
                    End If

                ElseIf temp.Contains("DOWNTIMEPID") Then
                    temp = temp.Replace("DOWNTIMEPID", "").Replace("=", "").Trim
                    tempParam = StrToPID(temp, True)
                    If tempParam = 0 Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0053", String.Format("Unable to parse '{0}' into a PID.", temp))
                    ElseIf Not di.Param_DoesExist(tempParam) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0054", String.Format("PID {0} does not exist.", PIDToStr(tempParam)))
                    Else
                        ' A downtime PID is accepted only if it is in the SC_DecimalBinary list
                        ' and its SPEC_PID_REP_TYPE is 4. The exceedance branch below uses the
                        ' same test with 3.
                        For Each p As Integer In di.GetListOfTypeXPIDs(ParameterTypeEnum.SC_DecimalBinary)
                            If p = tempParam Then
                                ' The special-value lookup runs only after tempParam is found in
                                ' the SC_DecimalBinary list. An exception here logs AER-0055 and
                                ' leaves tDowntimePID unset.
                                Try
                                    If di.Param_GetSpecialValue_Integer(tempParam, SpecialValueIntegerEnum.SPEC_PID_REP_TYPE) = 4 Then
                                        tDowntimePID = tempParam
                                    End If
                                Catch ex As Exception
                                    RaiseMessage(SeverityLevel.Warning, "AER-0055", "Unhandled special value call.")
                                End Try
                                ' The search stops at the first list entry equal to tempParam,
                                ' whether or not its report type matched.
                                Exit For
                            End If
                        Next p
                        ' This covers three cases: tempParam is not in the list, its report type
                        ' is not 4, or the lookup threw.
                        If tDowntimePID = 0 Then
                            RaiseMessage(SeverityLevel.Comment, "AER-0056", String.Format("PID {0} is not a downtime PID", PIDToStr(tempParam)))
                        Else
                            Try
                                ' This compares against mPID, so the report PID must already be
                                ' assigned above. A match is exposed as DowntimeCanBeInXValue.
                                If di.Param_GetSpecialValue_Integer(tempParam, SpecialValueIntegerEnum.SPEC_PID_SOURCE_ID) = rtnItem.mPID Then
                                    ' This flag can only be set after tDowntimePID is nonzero, so
                                    ' a True value always comes with a downtime PID.
                                    tDowntimeXValue = True
                                End If
                            Catch ex As Exception
                                RaiseMessage(SeverityLevel.Error, "AER-0057", "Unhandled special value call.")
                            End Try
                        End If
                    End If

                ElseIf temp.Contains("EXCEEDANCEPID") Then
                    temp = temp.Replace("EXCEEDANCEPID", "").Replace("=", "").Trim
                    tempParam = StrToPID(temp, True)
                    If tempParam = 0 Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0058", String.Format("Unable to parse '{0}' into a PID.", temp))
                    ElseIf Not di.Param_DoesExist(tempParam) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0059", String.Format("PID {0} does not exist.", PIDToStr(tempParam)))
                    Else
                        For Each p As Integer In di.GetListOfTypeXPIDs(ParameterTypeEnum.SC_DecimalBinary)
                            ' Same membership search as for downtime PIDs, but the accepted
                            ' SPEC_PID_REP_TYPE value is 3.
                            If p = tempParam Then
                                Try
                                    If di.Param_GetSpecialValue_Integer(tempParam, SpecialValueIntegerEnum.SPEC_PID_REP_TYPE) = 3 Then
                                        tExceedancePID = tempParam
                                    End If
                                Catch ex As Exception
                                    RaiseMessage(SeverityLevel.Warning, "AER-0060", "Unhandled special value call.")
                                End Try
                                Exit For
                            End If
                        Next p
                        ' As with downtime, a missing list entry, a report type other than 3, or a
                        ' failed lookup all end here with a Comment.
                        If tExceedancePID = 0 Then
                            RaiseMessage(SeverityLevel.Comment, "AER-0061", String.Format("PID {0} is not a exceedence PID", PIDToStr(tempParam)))
                        Else
                            Try
                                ' A match here is exposed as ExceedanceCanBeInXValue.
                                If di.Param_GetSpecialValue_Integer(tempParam, SpecialValueIntegerEnum.SPEC_PID_SOURCE_ID) = rtnItem.mPID Then
                                    tExceedanceXValue = True
                                End If
                            Catch ex As Exception
                                RaiseMessage(SeverityLevel.Error, "AER-0062", "Unhandled special value call.")
                            End Try
                        End If
                    End If

                ElseIf temp.Contains("AEREDITPID") Then
                    temp = temp.Replace("AEREDITPID", "").Replace("=", "").Trim
                    tempParam = StrToPID(temp, True)
                    If tempParam = 0 Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0063", String.Format("Unable to parse '{0}' into a PID.", temp))
                    ElseIf Not di.Param_DoesExist(tempParam) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0064", String.Format("PID {0} does not exist.", PIDToStr(tempParam)))
                    Else
                        ' An AER Edit PID is kept only when the report PID is not DBDataIO and the
                        ' edit PID itself is DBDataIO.
                        If rtnItem.mPIDIsDBIO Then
                            ' InfoOnly rather than Comment, because the edit PID is valid but not
                            ' applicable to a DBDataIO report PID.
                            RaiseMessage(SeverityLevel.InfoOnly, "AER-0065", String.Format("Report PID {0} is a DBDataIO PID. AER Edit PID {1} will be ignored.", PIDToStr(rtnItem.mPID), PIDToStr(tempParam)))
                        ElseIf di.Param_IsDBDataIO(tempParam) Then
                            ' The AEREDITPID rule reads mPIDIsDBIO, so it relies on the report PID
                            ' being set earlier in this function.
                            tAEREditPID = tempParam
                        Else
                            RaiseMessage(SeverityLevel.Comment, "AER-0066", String.Format("AER Edit PID {0} must be a DBDataIO PID.", PIDToStr(tempParam)))
                        End If
                    End If

                ElseIf temp.Contains("CTPSTARTDATETIME") Then
                    temp = temp.Replace("CTPSTARTDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    ' startPos is not read after the call. Only the returned string goes on to
                    ' IsDate.
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    ' IsDate and CDate parse using the current culture, so the accepted date
                    ' format follows the machine's regional settings. Every "=" in the piece was
                    ' removed, not just the separator.
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0068", String.Format("Unable to parse CTP Start Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        ' CDate runs only after IsDate accepted the same string. A value that
                        ' cannot be parsed leaves tCTP_Start as Nothing.
                        tCTP_Start = CDate(temp)
                    End If
                ElseIf temp.Contains("CTPENDDATETIME") Then
                    temp = temp.Replace("CTPENDDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0069", String.Format("Unable to parse CTP End Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        ' The same extraction and parsing as for the start date. The two dates are
                        ' not checked against each other.
                        tCTP_End = CDate(temp)
                    End If

                ElseIf temp.Contains("OTPSTARTDATETIME") Then
                    temp = temp.Replace("OTPSTARTDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0070", String.Format("Unable to parse OTP Start Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        ' OTP, PCP and COM dates follow exactly the CTP pattern, each with its own
                        ' message code.
                        tOTP_Start = CDate(temp)
                    End If
                ElseIf temp.Contains("OTPENDDATETIME") Then
                    temp = temp.Replace("OTPENDDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0071", String.Format("Unable to parse OTP End Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        tOTP_End = CDate(temp)
                    End If

                ElseIf temp.Contains("PCPSTARTDATETIME") Then
                    temp = temp.Replace("PCPSTARTDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0072", String.Format("Unable to parse PCP Start Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        tPCP_Start = CDate(temp)
                    End If
                ElseIf temp.Contains("PCPENDDATETIME") Then
                    temp = temp.Replace("PCPENDDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0073", String.Format("Unable to parse PCP End Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        tPCP_End = CDate(temp)
                    End If

                ElseIf temp.Contains("COMSTARTDATETIME") Then
                    temp = temp.Replace("COMSTARTDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0074", String.Format("Unable to parse COM Start Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        ' A later COMSTARTDATETIME piece with a valid date replaces an earlier
                        ' one. An invalid later piece leaves the earlier value in place.
                        tCOM_Start = CDate(temp)
                    End If
                ElseIf temp.Contains("COMENDDATETIME") Then
                    temp = temp.Replace("COMENDDATETIME", "").Replace("=", "").Trim
                    Dim startPos As Integer = -1
                    temp = ExtractEnclosedString(temp, """", "", 0, startPos, True)
                    If Not IsDate(temp) Then
                        RaiseMessage(SeverityLevel.Comment, "AER-0075", String.Format("Unable to parse COM End Date/Time. {0} is not a valid date/time.", temp))
                    Else
                        tCOM_End = CDate(temp)
                    End If

                End If

            Next piece
        End If


        ' The extra-field results are copied only here, after every piece has been read. A record
        ' with no Extra text ends with zero PIDs, False flags and no dates.
        rtnItem.mDowntimePID = tDowntimePID
        rtnItem.mDowntimeUsesPID = tDowntimeXValue
        rtnItem.mExceedPID = tExceedancePID
        rtnItem.mExceedUsesPID = tExceedanceXValue
        rtnItem.mMCPID = tMCPID
        rtnItem.mAEREditPID = tAEREditPID

        rtnItem.mCTPStartDateTime = tCTP_Start
        rtnItem.mCTPEndDateTime = tCTP_End
        rtnItem.mOTPStartDateTime = tOTP_Start
        rtnItem.mOTPEndDateTime = tOTP_End
        rtnItem.mPCPStartDateTime = tPCP_Start
        rtnItem.mPCPEndDateTime = tPCP_End
        rtnItem.mCOMStartDateTime = tCOM_Start
        rtnItem.mCOMEndDateTime = tCOM_End

        ' Keeps the source record alongside the parsed values.
        rtnItem.mConfigRecord = rec
        ' Reaching this line means every rejecting check passed. Recoverable problems have already
        ' been logged as Comments.
        Return rtnItem
    End Function

    ''' <summary>
    ''' Returns Nothing when the DI wrapper is missing or not set up, and an empty dictionary when
    ''' there are no records. Rejected records are logged and skipped.
    ''' </summary>
    Public Function GetAERConfigurationDictionary(ByVal di As DIWrapper) As AERConfigurationDictionary
        ' Created before the DI check, so it is discarded when the function returns Nothing.
        Dim rtnDict As New AERConfigurationDictionary

        ' OrElse keeps SetupIsOK from being read when di is Nothing.
        If di Is Nothing OrElse Not di.SetupIsOK Then
            RaiseMessage(SeverityLevel.Warning, "AER-005", "Unable to load AER configuration without DI.")
            Return Nothing
        End If

        Dim aerRecs As List(Of AER2RecordWrapper) = di.GetAERRecords
        ' Both a Nothing result and an empty list return an empty dictionary, not Nothing. Callers
        ' can tell that case apart from a missing DI.
        If aerRecs Is Nothing OrElse aerRecs.Count = 0 Then
            RaiseMessage(SeverityLevel.Comment, "AER-006", "No AER records found in configuration")
        Else
            For Each r As AER2RecordWrapper In aerRecs
                ' A rejected record logs twice: once with the specific reason from inside the
                ' conversion, and once here with the approval and station IDs.
                Dim item As AERConfigItem = AERConfigItemFromWrapper(di, r)
                If item Is Nothing Then
                    ' A missing VMV code is shown as 0 in this message.
                    RaiseMessage(SeverityLevel.Warning, "AER-007", "Error in loading AER record.", "ApprovalID=" & r.ApprovalID.ToString, "StationID=" & r.StationID.ToString, "VMVCode=" & r.ReportVMVCode.GetValueOrDefault.ToString)
                Else
                    Dim sConfig As AERStationConfiguration = Nothing
                    ' Inner dictionaries and station entries are created the first time an
                    ' approval or station is seen.
                    If rtnDict.ContainsKey(item.ApprovalID) Then
                        ' Each branch leaves sConfig pointing at the one station entry for this
                        ' approval and station pair, creating it when needed.
                        If rtnDict.Item(item.ApprovalID).ContainsKey(item.StationID) Then
                            sConfig = rtnDict.Item(item.ApprovalID).Item(item.StationID)
                        Else
                            sConfig = New AERStationConfiguration
                            rtnDict.Item(item.ApprovalID).Add(item.StationID, sConfig)
                        End If
                    Else
                        sConfig = New AERStationConfiguration
                        Dim d As New AERApprovalConfigurationDictionary
                        d.Add(item.StationID, sConfig)
                        rtnDict.Add(item.ApprovalID, d)
                    End If
                    ' Record types other than SS and RD are converted but not stored. Their
                    ' station entry is still created and may end up with no definitions.
                    Select Case item.RecordType
                        ' The station entry already exists at this point even if the item is then
                        ' discarded, so a station can have a Nothing SS definition and an empty RD
                        ' list.
                        Case TransactionTypeEnum.SS
                            ' The first SS record for a station wins, and later ones are logged
                            ' and ignored.
                            If sConfig.StationStatusDefinition Is Nothing Then
                                sConfig.StationStatusDefinition = item
                            Else
                                RaiseMessage(SeverityLevel.Warning, "AER-0004", String.Format("Duplicate Station Status Records defined for station {0}.", item.StationID), "ApprovalID=" & item.ApprovalID)
                            End If
                        Case TransactionTypeEnum.RD
                            ' RD items are kept in the order the records were read.
                            sConfig.ReportDetailDefinitions.Add(item)
                    End Select
                End If
            Next r
        End If

        ' Each approval key maps to a non-empty station dictionary, because a station entry is
        ' always added together with its approval entry.
        Return rtnDict
    End Function

End Module
