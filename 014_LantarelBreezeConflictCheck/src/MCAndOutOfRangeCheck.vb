' Checks one monitoring plan's hourly monitor readings against the unit's operating time and
' against the plan's span values, and adds each finding to a ConflictCollection. Run walks the
' configured records and finds each record's hourly series and its unit op-time series. For NOx
' and O2 it also finds a pitot-backup series. It then calls CheckHourlyMCsAgainstUnitOnlineStatus
' and, after GetSpanDVAs has fetched the high and low span series,
' CheckHourlyValuesAgainstSpanInfo. The series are read by a shared hour index, so they must cover
' the same hours in the same order. Lookup failures raise messages and make Run return False, but
' the loop goes on to the remaining records.
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports SpanScaleCodeType = Lantarel.Breeze.XmlQACert.SpanScaleCodeType

''' <summary>
''' Run is the only public entry point; every other function here is a private helper that Run
''' calls.
''' </summary>
Module MCAndOutOfRangeCheck
#Region " ----- Constants ----- "
    ''' <summary>
    ''' Message templates for String.Format. {0} takes the record's user-friendly item name and the
    ''' later slots take the reading, the limit or the monitor code. {1:00} pads the code to two
    ''' digits, so code 5 prints as 05.
    ''' </summary>
    Private Const cValueIsNull As String = "{0} is Null, but the monitor code (MC {1:00}) indicates the data is valid."
    Private Const cValueIsZero As String = "{0} is zero."
    Private Const cValueIsNegative As String = "{0} ({1}) is negative."
    Private Const cOverMPC As String = "{0} ({1}) is greater than the MPC ({2})."
    Private Const cOverMPF As String = "{0} ({1}) is greater than the MPF ({2})."
    Private Const cOver200PctMPC As String = "{0} ({1}) is greater than 200% of MPC ({2})."
    Private Const cOver200PctMPF As String = "{0} ({1}) is greater than 200% of MPF ({2})."
    Private Const cOver200PctHighRange As String = "{0} ({1}) is greater than 200% of full-scale high range ({2})."
    Private Const cOverLowRange As String = "{0} ({1}) is greater than the full-scale low range ({2}). Will report the default high range value ({3})."
    Private Const cOverHighRange As String = "{0} ({1}) is greater than the full-scale high range ({2})."
    Private Const cDownWithHighValue As String = "{0} is rather high ({1}) but the monitor code (MC {2:00}) indicates the data is offline."
    Private Const cO2DownWithLowValue As String = "{0} is rather low ({1}) but the monitor code (MC {2:00}) indicates the data is offline."
    ''' <summary>
    ''' {0:0.00} prints the op-time with two decimals, so 0.5 appears as 0.50.
    ''' </summary>
    Private Const cUnitOnlineMCOffline As String = "Unit op-time is {0:0.00}, but {1} is offline (MC {2:00})."
    Private Const cUnitOfflineMCOnline As String = "Unit op-time is {0:0.00}, but {1} is online (MC {2:00})."
    Private Const cUnitOnlineMCOfflinePB As String = "Unit op-time is {0:0.00}, but {1} and {2} are offline."
    Private Const cUnitOfflineMCOnlinePB As String = "Unit op-time is {0:0.00}, but {1} and {2} are online."
    Private Const cMissingData As String = "{0} is invalid. Missing data will be substituted."
    ''' <summary>
    ''' Percent of down hours that a series' offline conflicts must exceed before any of them is
    ''' reported, when no hour in the series has ScaleExceeded_29.
    ''' </summary>
    Private Const cOfflineConflictsNoMC29MaxPct As Integer = 10
    ''' <summary>
    ''' Stricter percent used instead when at least one hour in the series has ScaleExceeded_29.
    ''' </summary>
    Private Const cOfflineConflictsWithMC29MaxPct As Integer = 1
#End Region

#Region "Run"
    ''' <summary>
    ''' Returns True only when every selected record got its op-time DPA, its hourly DPA and, unless
    ''' it is opacity, a high span series. Conflicts are appended to the caller's collection, which
    ''' is never cleared here.
    ''' </summary>
    Public Function Run(ByVal mp As MonitoringPlan, _
                        ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                        ByVal rawHourlyData As DPADictionary, _
                        ByVal conflicts As ConflictCollection) As Boolean

        Dim returnValue As Boolean = True   'We are optimistic

        ' Cached across loop iterations so records of the same unit share one op-time DPA, which
        ' is looked up again only when the assembled key changes. It stays Nothing after a failed
        ' lookup, which forces a new lookup for the next record.
        Dim dpaOpTimeMain As IDPANumeric = Nothing 'Keep track of last op-time DPA.

        For Each breezeRecordMain As BreezeHourlyConfigRecord In breezeRecords.Values()
            ' Records of other facilities in the dictionary are skipped.
            If breezeRecordMain.ORIS = mp.ORISCode_ Then

                ' Only these parameters are checked. The pitot-backup NOx and O2 parameters are
                ' listed too, so backup records get their own span checks while being left out of
                ' the unit-status check further down.
                If breezeRecordMain.Parameter = BreezeHourlyParameterEnum.CO2_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.Flow_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.OPACITY_PCT_ _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.NOxppm_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.NOxppm_PB_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Dry_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Dry_PB_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Wet_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Wet_PB_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.SO2ppm_VMC _
                OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.HEAD_FLOW_PRESSURE_ Then


                    ' Records with any other data source type are skipped and do not affect the
                    ' result.
                    If breezeRecordMain.DataSourceType = DataSourceTypeEnum.Gaps OrElse _
                    breezeRecordMain.DataSourceType = DataSourceTypeEnum.Operating Then

                        ' Cleared by any failed lookup. Once it is False, the backup lookup and
                        ' both checks are skipped for this record, and Run's result becomes False.
                        Dim isGoodToGo As Boolean = True

                        'Get the op-time DPA. Keep track of the last one so we can speed things up if there are a lot of these DPAs
                        Dim opTimeItemName As String = HourlyParameterFunctions.AssembleItemName(breezeRecordMain.ORIS, breezeRecordMain.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
                        ' The key comparison detects a switch to a different unit's op-time
                        ' series.
                        If dpaOpTimeMain Is Nothing OrElse dpaOpTimeMain.Key <> opTimeItemName Then

                            ' TryCast yields Nothing both when the item is absent and when it is
                            ' not numeric, and both cases are reported below as a missing DPA.
                            dpaOpTimeMain = TryCast(rawHourlyData.ItemOrNothing(opTimeItemName), IDPANumeric)   'For this parameter, op-time is decimal

                            If dpaOpTimeMain Is Nothing Then
                                ' Because the cache stays Nothing after this, every later record
                                ' of the same unit looks it up again and raises this message
                                ' again.
                                MessageRaising.RaiseMessage(SeverityLevel.Serious, _
                                                      "BCC-0105", _
                                                      "Can't check hourly data against monitoring plan spans because unit op-time DPA is missing.", _
                                                      "Key=" & breezeRecordMain.ItemName, _
                                                      "OpTimeKey=" & opTimeItemName)
                                isGoodToGo = False
                            Else
                                dpaOpTimeMain.AreAllValuesNullOrZero()
                            End If
                        End If

                        'Get the hourly DPA
                        Dim dpaValuesMain As IDPANumeric = CType(rawHourlyData.ItemOrNothing(breezeRecordMain.ItemName), IDPANumeric)
                        ' Unlike the TryCast used for op-time, the CType above throws if the item
                        ' exists but is not an IDPANumeric, so only absence reaches this branch.
                        ' This message can follow the op-time message for the same record.
                        If dpaValuesMain Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Serious, _
                                "BCC-0106", _
                                "Can't check hourly data against monitoring plan spans because DPA is missing.", _
                                "Key=" & breezeRecordMain.ItemName)
                            isGoodToGo = False
                        End If

                        Dim breezeRecordPB As BreezeHourlyConfigRecord = Nothing
                        Dim dpaValuesPB As IDPANumeric = Nothing

                        'For parameters with a backup, get the corresponding backup data
                        If isGoodToGo Then
                            ' Only NOx, dry O2 and wet O2 have a pitot-backup counterpart.
                            ' breezeRecordPB stays Nothing when the backup record is absent from
                            ' breezeRecords or its DPA from rawHourlyData, and the unit status
                            ' check then judges the main monitor alone.
                            If breezeRecordMain.Parameter = BreezeHourlyParameterEnum.NOxppm_VMC _
                            OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Dry_VMC _
                            OrElse breezeRecordMain.Parameter = BreezeHourlyParameterEnum.O2Wet_VMC Then
                                ' The Select covers exactly the three parameters let through by
                                ' the If above, so this variable is assigned before use.
                                Dim pitotBackupParameter As BreezeHourlyParameterEnum
                                Select Case breezeRecordMain.Parameter
                                    Case BreezeHourlyParameterEnum.NOxppm_VMC
                                        pitotBackupParameter = BreezeHourlyParameterEnum.NOxppm_PB_VMC
                                    Case BreezeHourlyParameterEnum.O2Dry_VMC
                                        pitotBackupParameter = BreezeHourlyParameterEnum.O2Dry_PB_VMC
                                    Case BreezeHourlyParameterEnum.O2Wet_VMC
                                        pitotBackupParameter = BreezeHourlyParameterEnum.O2Wet_PB_VMC
                                End Select

                                ' The backup key uses the same facility and unit as the main
                                ' record; only the parameter differs. For example, a NOxppm_VMC
                                ' record looks for NOxppm_PB_VMC on its own unit.
                                breezeRecordPB = breezeRecords.ItemOrNothing(HourlyParameterFunctions.AssembleItemName(breezeRecordMain.ORIS, breezeRecordMain.UnitStackPipeID, pitotBackupParameter, Nothing))
                                If breezeRecordPB IsNot Nothing Then
                                    dpaValuesPB = CType(rawHourlyData.ItemOrNothing(breezeRecordPB.ItemName), IDPANumeric)
                                    If dpaValuesPB Is Nothing Then breezeRecordPB = Nothing
                                End If
                            End If
                        End If

                        'Check hourly monitor code agains the unit online status
                        If isGoodToGo AndAlso _
                            breezeRecordMain.Parameter <> BreezeHourlyParameterEnum.NOxppm_PB_VMC AndAlso _
                            breezeRecordMain.Parameter <> BreezeHourlyParameterEnum.O2Dry_PB_VMC AndAlso _
                            breezeRecordMain.Parameter <> BreezeHourlyParameterEnum.O2Wet_PB_VMC Then
                            ' And, not AndAlso, evaluates both operands, so this check runs for
                            ' every record even after an earlier failure has made returnValue
                            ' False.
                            returnValue = returnValue And _
                            CheckHourlyMCsAgainstUnitOnlineStatus(breezeRecordMain, _
                                                                  breezeRecordPB, _
                                                                  dpaOpTimeMain, _
                                                                  dpaValuesMain, _
                                                                  dpaValuesPB, _
                                                                  conflicts)
                        End If

                        'Check hourly values agains monitoring plan span values
                        If isGoodToGo Then
                            ' Filled ByRef by GetSpanDVAs. Either can come back Nothing, and for
                            ' opacity both do.
                            Dim dpaSpanH As DPA(Of MonitoringSpanData) = Nothing
                            Dim dpaSpanL As DPA(Of MonitoringSpanData) = Nothing
                            ' isGoodToGo is reused here. It becomes False when the unit is
                            ' unknown, the parameter is unexpected or no high span exists, and
                            ' that False also flows into Run's result at the end of the record.
                            isGoodToGo = GetSpanDVAs(mp, _
                                breezeRecordMain, _
                                dpaValuesMain.BeginDate, _
                                dpaSpanH, _
                                dpaSpanL)

                            ' Opacity reaches this call with both span series Nothing because
                            ' GetSpanDVAs returns True for it early; the value check then uses a
                            ' fixed 100 percent ceiling.
                            If isGoodToGo Then
                                'Check hourly values against monitoring plan span info
                                CheckHourlyValuesAgainstSpanInfo(breezeRecordMain, _
                                    dpaOpTimeMain, _
                                    dpaSpanH, _
                                    dpaSpanL, _
                                    dpaValuesMain, _
                                    conflicts)
                            End If
                        End If

                        ' Any record that failed a lookup or span fetch makes Run return False,
                        ' yet later records are still processed.
                        returnValue = returnValue And isGoodToGo
                    End If
                End If
            End If
        Next

        Return returnValue
    End Function
#End Region

#Region "GetSpenDVAs"
    ''' <summary>
    ''' Maps the record's parameter to a span component and fetches the unit's high span series and,
    ''' except for flow and pressure, its low span series. Returns True only when a high series with
    ''' at least one value was found, or returns True at once for opacity, which needs no span.
    ''' </summary>
    Private Function GetSpanDVAs(ByVal mp As MonitoringPlan, _
                                 ByVal breezeRecord As BreezeHourlyConfigRecord, _
                                 ByVal startDate As Date, _
                                 ByRef dpaSpanH As DPA(Of MonitoringSpanData), _
                                 ByRef dpaSpanL As DPA(Of MonitoringSpanData)) As Boolean

        ' Reset first so that every early Return leaves both outputs Nothing rather than whatever
        ' the caller passed in.
        dpaSpanH = Nothing  'In case we opt out.
        dpaSpanL = Nothing

        ' If this lookup fails, all span checks stop for the record, since both spans come from
        ' the unit.
        Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(breezeRecord.UnitStackPipeID)
        If unit Is Nothing Then
            'This is actually a serious condition. Can't check anything!
            MessageRaising.RaiseMessage(SeverityLevel.Serious, _
                                  "BCC-0107", _
                  String.Format("Can't check hourly data against monitoring plan spans because '{0}' is not a unit.", breezeRecord.UnitStackPipeID), _
                  "Key=" & breezeRecord.ItemName)
            Return False
        End If

        Dim componentType As SpanComponentTypeCodeType
        Select Case breezeRecord.Parameter
            ' Main and backup variants share one component, so a backup monitor is judged against
            ' the same span entries as its main monitor.
            Case BreezeHourlyParameterEnum.NOxppm_VMC, BreezeHourlyParameterEnum.NOxppm_PB_VMC
                componentType = SpanComponentTypeCodeType.NOx
            Case BreezeHourlyParameterEnum.SO2ppm_VMC
                componentType = SpanComponentTypeCodeType.SO2
            Case BreezeHourlyParameterEnum.Flow_VMC
                componentType = SpanComponentTypeCodeType.Flow
            Case BreezeHourlyParameterEnum.CO2_VMC, BreezeHourlyParameterEnum.CO2_PB_VMC
                componentType = SpanComponentTypeCodeType.CO2
            ' Wet O2 and its backup are checked against the O2 span entries.
            Case BreezeHourlyParameterEnum.O2Dry_VMC, BreezeHourlyParameterEnum.O2Dry_PB_VMC, BreezeHourlyParameterEnum.O2Wet_VMC, BreezeHourlyParameterEnum.O2Wet_PB_VMC
                componentType = SpanComponentTypeCodeType.O2
            Case BreezeHourlyParameterEnum.HEAD_FLOW_PRESSURE_
                componentType = SpanComponentTypeCodeType.Pressure
            ' Opacity needs no span. Returning True with both outputs Nothing lets the caller run
            ' the value checks against a fixed 100 percent ceiling.
            Case BreezeHourlyParameterEnum.OPACITY_PCT_
                Return True
            ' Any other parameter is an error, and returning False keeps Run from checking spans
            ' for it.
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, _
                                      "BCC-0108", _
                    "Unexpected parameter.", _
                    "Key=" & breezeRecord.ItemName)
                Return False
        End Select

        ' Both spans are requested for the date of the hourly series' first hour and are then read
        ' by the same hour index as the values.
        dpaSpanH = unit.GetMonitoringSpanDPAForQuarter_(startDate, componentType, SpanScaleCodeType.High)
        ' A series whose values are all Nothing is treated as absent. It is dropped and reported,
        ' and the final Return then yields False.
        If dpaSpanH.AreAllValuesNothing() Then
            dpaSpanH = Nothing  'Dude. They must not need it (much).
            MessageRaising.RaiseMessage(SeverityLevel.Serious, _
                                  "BCC-0109", _
                                  String.Format("Monitoring plan does not define any high span data for '{0}'.", componentType.ToString()), _
                                  "Key=" & breezeRecord.ItemName)
        End If

        ' Flow and pressure are never given a low span. A missing low span is not an error, unlike
        ' a missing high span.
        Select Case componentType
            Case SpanComponentTypeCodeType.Flow, SpanComponentTypeCodeType.Pressure
                'No low range data.
            Case Else
                dpaSpanL = unit.GetMonitoringSpanDPAForQuarter_(startDate, componentType, SpanScaleCodeType.Low)
                If dpaSpanL.AreAllValuesNothing Then
                    dpaSpanL = Nothing  'Whatever. Not that important anyway.
                End If
        End Select

        ' The result depends only on the high span; a missing low span never fails the record.
        Return dpaSpanH IsNot Nothing
    End Function
#End Region

#Region "CheckHourlyValuesAgainstSpanInfo"
    ''' <summary>
    ''' For each hour, reads that hour's span entries. A reading with a good monitor code is checked
    ''' for null, zero, negative and out-of-range values and against MPC or MPF. A down code with an
    ''' implausible reading produces an offline conflict instead. Offline conflicts are held back
    ''' and added only if they exceed a share of the down hours. Returns False only when an
    ''' unexpected parameter was reported.
    ''' </summary>
    Private Function CheckHourlyValuesAgainstSpanInfo(ByVal breezeRecord As BreezeHourlyConfigRecord, _
                                                      ByVal dpaOpTime As IDPANumeric, _
                                                      ByVal dpaSpanH As DPA(Of MonitoringSpanData), _
                                                      ByVal dpaSpanL As DPA(Of MonitoringSpanData), _
                                                      ByVal dpaValues As IDPANumeric, _
                                                      ByVal conflicts As ConflictCollection) As Boolean

        Dim returnValue As Boolean = True   'And we are optimistic

        ' Both arrays name only this record. They differ in the third constructor flag, and the
        ' variant with it set is used where the message includes the monitor code.
        Dim oneItemArray As OneConflict.OneConflictItemName() = _
            {New OneConflict.OneConflictItemName(breezeRecord.ItemName, True, False)}

        Dim oneItemArrayWithMC As OneConflict.OneConflictItemName() = _
            {New OneConflict.OneConflictItemName(breezeRecord.ItemName, True, True)}

        ' Kept apart from conflicts so the whole set can be dropped when the threshold at the end
        ' is not reached.
        Dim offlineConflicts As New ConflictCollection    'So we can report 1 message for a bunch of conflicts.
        Dim hasMC29 As Boolean
        ' Counts every hour with a down code, including ScaleExceeded_29 hours that get no value
        ' test. It is the base of the threshold at the end.
        Dim numberOfPossibleOfflineChecks = 0
        ' Makes BCC-0119 appear at most once per series instead of once per down hour.
        Dim unexpectedParameterReported As Boolean

        ' One pass per hour of the hourly series. The span series are read at the same index, so
        ' they must line up hour for hour with the values.
        For index As Integer = 0 To dpaValues.Count - 1

            Dim extremeEmission As Boolean = False

            Dim vmcValue As TermiteDecimalMC = dpaValues.GetVMC_DecimalMC(index)
            Dim hourlyMC As MCFunctions.MCEnum = vmcValue.MC

#Region "Get the span information"
            'Get the mpc and mpf values for this hour.
            Dim fullScaleLowRangeValue As TermiteDecimal = TermiteDecimal.Null
            If dpaSpanL IsNot Nothing Then
                Dim dataSpanL As MonitoringSpanData = dpaSpanL.GetValue(index)
                If dataSpanL IsNot Nothing Then
                    fullScaleLowRangeValue = CType(dataSpanL.FullScaleRange_, TermiteDecimal)
                End If
            End If


            ' These all stay Null unless the high span series has an entry for this hour. A Null
            ' or zero value disables every check that uses it.
            Dim fullScaleHighRange As TermiteDecimal = TermiteDecimal.Null
            Dim maximumCase1Limit As TermiteDecimal = TermiteDecimal.Null 'MPC
            Dim autoAuditRangeValue As TermiteDecimal = TermiteDecimal.Null  'MPC
            Dim autoAuditFlowRangeValue As TermiteDecimal = TermiteDecimal.Null
            Dim defaultHighRangeValue As TermiteDecimal = TermiteDecimal.Null
            If dpaSpanH IsNot Nothing Then
                Dim dataSpanH As MonitoringSpanData = dpaSpanH.GetValue(index)
                If dataSpanH IsNot Nothing Then
                    fullScaleHighRange = CType(dataSpanH.FullScaleRange_, TermiteDecimal)
                    maximumCase1Limit = CType(dataSpanH.MPCValue_, TermiteDecimal)
                    ' For non-flow parameters the MPC serves both as the 200% base for codes 35
                    ' and 36 and as the BCC-0300 limit.
                    autoAuditRangeValue = CType(dataSpanH.MPCValue_, TermiteDecimal)
                    ' Flow records swap in the flow full-scale range and the MPF.
                    ' autoAuditRangeValue keeps the MPC, so for flow the BCC-0300 test still comes
                    ' first and BCC-0301 is reached only when it does not fire.
                    If breezeRecord.ParameterGroup = BreezeHourlyParameterGroupEnum.Flow Then
                        fullScaleHighRange = CType(dataSpanH.FlowFullScaleRange_, TermiteDecimal)
                        maximumCase1Limit = CType(dataSpanH.MPFValue_, TermiteDecimal)
                        autoAuditFlowRangeValue = CType(dataSpanH.MPFValue_, TermiteDecimal)
                    End If
                    defaultHighRangeValue = CType(dataSpanH.DefaultHighRange_, TermiteDecimal)
                End If
            ElseIf breezeRecord.ParameterGroup = BreezeHourlyParameterGroupEnum.OPACITY_PCT_ Then
                'We don;t care about the monitoring plan for opacity.
                'Beause, the BCC does not evaluate opacity hourly values...
                fullScaleHighRange = CType(100D, TermiteDecimal) 'Opacity can't go higher than 100%
            End If
#End Region

            ' Good codes get value checks and down codes are handled in the ElseIf below. Any
            ' other code gets no check here; CheckHourlyMCsAgainstUnitOnlineStatus reports it as
            ' missing data.
            If MCFunctions.IsMonitorCodeGood(hourlyMC) Then
                'Monitoring plan checks.
                Dim outOfRangeLimit As TermiteDecimal = TermiteDecimal.Null
                Dim outOfRangeMsg As String = Nothing
                ' For these two codes the limit is 200% of the cap. For example, MPC 500 gives a
                ' limit of 1000, so a reading of 1200 raises BCC-0113 and 900 does not. The cap is
                ' used only when a default high range is defined; otherwise twice the full-scale
                ' high range is used.
                If hourlyMC = MCFunctions.MCEnum.RelativeAccuracyTestAudit_35 OrElse hourlyMC = MCFunctions.MCEnum.QualityAssuranceCalibration_36 Then
                    'Out of range = 200% of MPC
                    If Not defaultHighRangeValue.IsNullOrZero Then
                        ' With a default high range but no cap, no limit is set and the range
                        ' check is skipped for this hour.
                        If Not maximumCase1Limit.IsNullOrZero Then
                            outOfRangeLimit.Value = 2 * maximumCase1Limit.Value
                            If breezeRecord.Parameter = BreezeHourlyParameterEnum.Flow_VMC Then
                                outOfRangeMsg = cOver200PctMPF
                            Else
                                outOfRangeMsg = cOver200PctMPC
                            End If
                        End If
                    ElseIf Not fullScaleHighRange.IsNullOrZero Then
                        'This is a change requested on 8/18/2010
                        outOfRangeLimit.Value = 2 * fullScaleHighRange.Value
                        outOfRangeMsg = cOver200PctHighRange
                    End If
                Else
                    'Out of range is defined as higher than the full-scale range.
                    If Not defaultHighRangeValue.IsNullOrZero AndAlso Not fullScaleLowRangeValue.IsNullOrZero Then
                        outOfRangeLimit = fullScaleLowRangeValue
                        ' Only the fourth slot is filled now. The literal {0}, {1} and {2} passed
                        ' in are copied into the text, so the later Format at BCC-0113 can fill in
                        ' name, reading and limit.
                        outOfRangeMsg = String.Format(cOverLowRange, "{0}", "{1}", "{2}", defaultHighRangeValue.ValueOrZero)
                    Else
                        ' Without both values the full-scale high range is the limit; if it is
                        ' Null or zero the range check cannot fire.
                        outOfRangeLimit = fullScaleHighRange
                        outOfRangeMsg = cOverHighRange
                    End If
                End If


                'Out of range check
                If vmcValue.IsNull Then
                    ' A null reading under a good code is Serious. The remaining tests are ElseIf,
                    ' so each hour yields at most one of null, zero, negative or out-of-range.
                    conflicts.Add("BCC-0110", _
                                  String.Format(cValueIsNull, breezeRecord.UserFriendlyItemName, CInt(hourlyMC)), _
                                  ConflictSeverity.Serious, _
                                  dpaValues.TimestampForIndex(index), _
                                  oneItemArrayWithMC)
                ElseIf vmcValue.Value = 0 Then
                    ' Zero and negative flow readings are Serious; for other parameters they are
                    ' only online warnings.
                    If breezeRecord.Parameter = BreezeHourlyParameterEnum.Flow_VMC Then
                        conflicts.Add("BCC-0447", _
                                      String.Format(cValueIsZero, breezeRecord.UserFriendlyItemName), _
                                      ConflictSeverity.Serious, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    Else
                        conflicts.Add("BCC-0111", _
                                      String.Format(cValueIsZero, breezeRecord.UserFriendlyItemName), _
                                      ConflictSeverity.OnlineWarning, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    End If
                ElseIf vmcValue.Value < 0 Then
                    If breezeRecord.Parameter = BreezeHourlyParameterEnum.Flow_VMC Then
                        conflicts.Add("BCC-0448", _
                                      String.Format(cValueIsNegative, breezeRecord.UserFriendlyItemName, vmcValue.ValueOrZero.ToString()), _
                                      ConflictSeverity.Serious, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    Else
                        conflicts.Add("BCC-0112", _
                                      String.Format(cValueIsNegative, breezeRecord.UserFriendlyItemName, vmcValue.ValueOrZero.ToString()), _
                                      ConflictSeverity.OnlineWarning, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    End If
                ElseIf Not outOfRangeLimit.IsNullOrZero AndAlso vmcValue.ValueOrZero > outOfRangeLimit.Value Then
                    Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                    If extremeEmission Then
                        severity = ConflictSeverity.Info
                    End If

                    ' The template was chosen above. Its first three slots get name, reading and
                    ' limit, and for codes 35 and 36 the limit is the doubled value.
                    conflicts.Add("BCC-0113", _
                                  String.Format(outOfRangeMsg, breezeRecord.UserFriendlyItemName, vmcValue.ValueOrZero.ToString(), outOfRangeLimit.ToString()), _
                                  severity, _
                                  dpaValues.TimestampForIndex(index), _
                                  oneItemArray)
                End If

                ' Codes 35 and 36 skip the cap checks. For other good codes these checks run in
                ' addition to the range test, so one hour can raise both BCC-0113 and BCC-0300 or
                ' BCC-0301.
                If vmcValue.HasValue AndAlso Not hourlyMC = MCFunctions.MCEnum.RelativeAccuracyTestAudit_35 AndAlso Not hourlyMC = MCFunctions.MCEnum.QualityAssuranceCalibration_36 Then
                    'MPC and MPF checks

                    If Not autoAuditRangeValue.IsNullOrZero AndAlso vmcValue.ValueOrZero > autoAuditRangeValue.Value Then
                        Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                        If extremeEmission Then
                            severity = ConflictSeverity.Info
                        End If
                        conflicts.Add("BCC-0300", _
                                      String.Format(cOverMPC, breezeRecord.UserFriendlyItemName, vmcValue.ValueOrZero.ToString(), autoAuditRangeValue.ToString()), _
                                      severity, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    ElseIf Not autoAuditFlowRangeValue.IsNullOrZero AndAlso vmcValue.ValueOrZero > autoAuditFlowRangeValue.Value Then
                        Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                        If extremeEmission Then
                            severity = ConflictSeverity.Info
                        End If
                        conflicts.Add("BCC-0301", _
                                      String.Format(cOverMPF, breezeRecord.UserFriendlyItemName, vmcValue.ValueOrZero.ToString(), autoAuditFlowRangeValue.ToString()), _
                                      severity, _
                                      dpaValues.TimestampForIndex(index), _
                                      oneItemArray)
                    End If

                End If

            ElseIf MCFunctions.IsMonitorCodeDown(hourlyMC) Then
                numberOfPossibleOfflineChecks += 1
                ' A ScaleExceeded_29 hour gets no value test; it only marks the series for the
                ' stricter threshold.
                If hourlyMC = MCFunctions.MCEnum.ScaleExceeded_29 Then
                    hasMC29 = True
                Else
                    Select Case breezeRecord.Parameter
                        Case BreezeHourlyParameterEnum.CO2_VMC
                            ' CO2 uses a fixed limit rather than a span-based one, so it is
                            ' checked even without span data.
                            If vmcValue.ValueOrZero > cDownCO2Limit Then
                                offlineConflicts.Add("BCC-0114", _
                                                     String.Format(cDownWithHighValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        Case BreezeHourlyParameterEnum.Flow_VMC
                            ' Flow down hours are flagged above 5% of the full-scale high range;
                            ' for example, a range of 1,000,000 gives 50,000. The values go
                            ' through Double only for this comparison.
                            If Not fullScaleHighRange.IsNullOrZero AndAlso Convert.ToDouble(vmcValue.ValueOrZero) > Convert.ToDouble(fullScaleHighRange.Value) * 0.05 Then
                                offlineConflicts.Add("BCC-0115", _
                                                     String.Format(cDownWithHighValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        Case BreezeHourlyParameterEnum.NOxppm_VMC, BreezeHourlyParameterEnum.NOxppm_PB_VMC
                            ' NOx prefers the low range and falls back to the high range. The
                            ' reading must exceed both 10% of that range and the fixed ppm limit:
                            ' a low range of 200 gives 20, so 30 ppm is flagged only if it is also
                            ' above the limit.
                            Dim fullScale = fullScaleLowRangeValue
                            If fullScaleLowRangeValue.IsNullOrZero Then
                                fullScale = fullScaleHighRange
                            End If
                            If Not fullScale.IsNullOrZero AndAlso Convert.ToDouble(vmcValue.ValueOrZero) > Convert.ToDouble(fullScale.Value) * 0.1 _
                            AndAlso vmcValue.ValueOrZero > cDownNOxLimitPPM Then
                                offlineConflicts.Add("BCC-0116", _
                                                     String.Format(cDownWithHighValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        Case BreezeHourlyParameterEnum.O2Dry_VMC, BreezeHourlyParameterEnum.O2Dry_PB_VMC, BreezeHourlyParameterEnum.O2Wet_VMC, BreezeHourlyParameterEnum.O2Wet_PB_VMC
                            ' Wet O2 shares the dry O2 rule. The IsNull guard is needed because
                            ' ValueOrZero would turn a null reading into 0, which is below 19.
                            If Not vmcValue.IsNull AndAlso vmcValue.ValueOrZero < cDownO2Limit Then
                                offlineConflicts.Add("BCC-0117", _
                                                     String.Format(cO2DownWithLowValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        ' SO2 follows the same two-part rule as NOx, with its own fixed ppm limit.
                        Case BreezeHourlyParameterEnum.SO2ppm_VMC
                            Dim fullScale = fullScaleLowRangeValue
                            If fullScaleLowRangeValue.IsNullOrZero Then
                                fullScale = fullScaleHighRange
                            End If
                            If Not fullScale.IsNullOrZero AndAlso Convert.ToDouble(vmcValue.ValueOrZero) > Convert.ToDouble(fullScale.Value) * 0.1 _
                            AndAlso vmcValue.ValueOrZero > cDownSO2LimitPPM Then
                                offlineConflicts.Add("BCC-0118", _
                                                     String.Format(cDownWithHighValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        ' Pressure uses 10% of the high range, since it never has a low span.
                        Case BreezeHourlyParameterEnum.HEAD_FLOW_PRESSURE_
                            If Not fullScaleHighRange.IsNullOrZero AndAlso Convert.ToDouble(vmcValue.ValueOrZero) > Convert.ToDouble(fullScaleHighRange.Value) * 0.1 Then
                                offlineConflicts.Add("BCC-0443", _
                                                     String.Format(cDownWithHighValue, breezeRecord.UserFriendlyItemName, vmcValue.Value.ToString(), CInt(hourlyMC)), _
                                                     ConflictSeverity.OfflineWarning, _
                                                     dpaValues.TimestampForIndex(index), _
                                                     oneItemArrayWithMC)
                            End If

                        ' Reached by parameters with no offline rule here, such as OPACITY_PCT_.
                        ' Such a series makes the method return False.
                        Case Else
                            If Not unexpectedParameterReported Then
                                MessageRaising.RaiseMessage(SeverityLevel.Serious, _
                                                      "BCC-0119", _
                                    "Can't check offline values against full-scale range. Unexpected parameter.", _
                                    "Key=" & breezeRecord.ItemName)
                                unexpectedParameterReported = True
                                returnValue = False
                            End If

                    End Select
                End If
            End If
        Next

        ' Offline conflicts are all or nothing. For example, 200 down hours without code 29 give a
        ' threshold of 20: 21 conflicts are all added, and 20 are all dropped. With code 29 the
        ' threshold is 2.
        If offlineConflicts.Count > 0 Then
            'Get maximum number of exceptions allowed
            Dim maxExceptionPct As Decimal = cOfflineConflictsNoMC29MaxPct
            ' hasMC29 stays True once any hour in the series had MC 29 and is never reset, so one
            ' such hour tightens the threshold for the whole series.
            If hasMC29 Then
                maxExceptionPct = cOfflineConflictsWithMC29MaxPct
            End If
            ' The comparison is strict and uses Decimal arithmetic, so 7 down hours at 10% give
            ' 0.7 and a single conflict is enough to report.
            If offlineConflicts.Count > numberOfPossibleOfflineChecks * (maxExceptionPct / 100) Then
                conflicts.AddRange(offlineConflicts)
            End If
        End If

        Return returnValue
    End Function
#End Region

#Region "CheckHourlyMCsAgainstUnitOnlineStatus"
    ''' <summary>
    ''' Compares each hour's monitor code with the unit op-time: a running unit needs a monitor that
    ''' is not down, and a stopped unit needs a down code. With a backup, a conflict needs both
    ''' monitors to disagree with the unit. dpaOpTime, and dpaValuesPB when breezeRecordPB is set,
    ''' must be non-null and aligned by index with dpaValuesMain; Run ensures the non-null part.
    ''' </summary>
    Private Function CheckHourlyMCsAgainstUnitOnlineStatus(ByVal breezeRecordMain As BreezeHourlyConfigRecord, _
                                                           ByVal breezeRecordPB As BreezeHourlyConfigRecord, _
                                                           ByVal dpaOpTime As IDPANumeric, _
                                                           ByVal dpaValuesMain As IDPANumeric, _
                                                           ByVal dpaValuesPB As IDPANumeric, _
                                                           ByVal conflicts As ConflictCollection) As Boolean

        Dim returnValue As Boolean = True   'And we are optimistic

        ' Attaches both the monitor and the op-time series to each conflict. It is built once
        ' outside the loop because it depends only on the records.
        Dim mainItemArray As OneConflict.OneConflictItemName() = _
            {New OneConflict.OneConflictItemName(breezeRecordMain.ItemName, False, True), _
            New OneConflict.OneConflictItemName(dpaOpTime.Key, True, False)}

        Dim missingDataItemArray As OneConflict.OneConflictItemName() = _
        {New OneConflict.OneConflictItemName(breezeRecordMain.ItemName, True, True)}

        For index As Integer = 0 To dpaValuesMain.Count - 1
            Dim opTime As TermiteDecimal = dpaOpTime.GetValue_Decimal(index)
            Dim unitOnline As Boolean = False
            Dim unitOffline = False
            ' A Null op-time leaves both flags False, so that hour raises no conflict. Zero means
            ' offline, and any positive value, even 0.01, means online.
            If Not opTime.IsNull Then
                unitOnline = (opTime.Value > 0)
                unitOffline = Not unitOnline
            End If

            Dim mainMC As MCFunctions.MCEnum = dpaValuesMain.GetMC(index)
            Dim mainOffline As Boolean = MCFunctions.IsMonitorCodeDown(mainMC)
            ' A code counts as missing data when it is neither down nor good. Such a code still
            ' counts as not offline, so on a stopped unit it yields BCC-0121.
            Dim mainMissingData As Boolean = Not mainOffline AndAlso Not MCFunctions.IsMonitorCodeGood(mainMC)

            ' Without a backup, the main monitor alone must match the unit's state.
            If breezeRecordPB Is Nothing Then
                If unitOnline AndAlso mainOffline Then
                    conflicts.Add("BCC-0120", _
                                  String.Format(cUnitOnlineMCOffline, opTime.Value, breezeRecordMain.UserFriendlyItemName, CInt(mainMC)), _
                                  ConflictSeverity.Serious, _
                                  dpaOpTime.TimestampForIndex(index), _
                                  mainItemArray)
                ElseIf unitOffline AndAlso Not mainOffline Then
                    conflicts.Add("BCC-0121", _
                                  String.Format(cUnitOfflineMCOnline, opTime.Value, breezeRecordMain.UserFriendlyItemName, CInt(mainMC)), _
                                  ConflictSeverity.Serious, _
                                  dpaOpTime.TimestampForIndex(index), _
                                  mainItemArray)
                ElseIf unitOnline Then
                    'No problem. Neither item is offline.

                    If mainMissingData Then
                        ' Info-level note, reached only when the unit is online and the main
                        ' monitor is not down.
                        conflicts.Add("BCC-0214", _
                                      String.Format(cMissingData, breezeRecordMain.UserFriendlyItemName), _
                                      ConflictSeverity.Info, _
                                      dpaOpTime.TimestampForIndex(index), _
                                      missingDataItemArray)
                    End If

                End If
            Else

                ' The backup-side item arrays are built here because breezeRecordPB is non-null
                ' only in this branch.
                Dim mainItemArrayPB As OneConflict.OneConflictItemName() = _
                ({New OneConflict.OneConflictItemName(breezeRecordPB.ItemName, False, True), _
                New OneConflict.OneConflictItemName(dpaOpTime.Key, True, False)})

                Dim bothItemArray As OneConflict.OneConflictItemName() = _
                 (New OneConflict.OneConflictItemName() _
                    {New OneConflict.OneConflictItemName(breezeRecordMain.ItemName, False, True), _
                    New OneConflict.OneConflictItemName(breezeRecordPB.ItemName, False, True), _
                    New OneConflict.OneConflictItemName(dpaOpTime.Key, True, False)})


                Dim missingDataItemArrayPB As OneConflict.OneConflictItemName() = _
            {New OneConflict.OneConflictItemName(breezeRecordPB.ItemName, False, True)}


                Dim missingDataItemArrayBoth As OneConflict.OneConflictItemName() = _
            {New OneConflict.OneConflictItemName(breezeRecordMain.ItemName, True, True), _
             New OneConflict.OneConflictItemName(breezeRecordPB.ItemName, False, True)}

                ' The backup series is read at the same index as the main one, so both must cover
                ' the same hours.
                Dim pbMC As MCFunctions.MCEnum = dpaValuesPB.GetMC(index)
                Dim pbOffline As Boolean = MCFunctions.IsMonitorCodeDown(pbMC)
                Dim pbMissingData As Boolean = Not pbOffline AndAlso Not MCFunctions.IsMonitorCodeGood(pbMC)

                ' With a backup, a running unit is a conflict only if both monitors are down, and
                ' a stopped unit only if neither is; one monitor covering the hour is enough.
                If unitOnline AndAlso mainOffline AndAlso pbOffline Then
                    conflicts.Add("BCC-0469", _
                                  String.Format(cUnitOnlineMCOfflinePB, opTime.Value, breezeRecordMain.UserFriendlyItemName, breezeRecordPB.UserFriendlyItemName), _
                                  ConflictSeverity.Serious, _
                                  dpaOpTime.TimestampForIndex(index), _
                                  bothItemArray)

                ElseIf unitOffline AndAlso Not mainOffline AndAlso Not pbOffline Then
                    conflicts.Add("BCC-0470", _
                                  String.Format(cUnitOfflineMCOnlinePB, opTime.Value, breezeRecordMain.UserFriendlyItemName, breezeRecordPB.UserFriendlyItemName), _
                                  ConflictSeverity.Serious, _
                                  dpaOpTime.TimestampForIndex(index), _
                                  bothItemArray)
                Else
                    ' Every other case falls here, including one monitor down on a running unit.
                    ' Each monitor's missing data is noted separately, so one hour can add both
                    ' BCC-0471 and BCC-0472.
                    If unitOnline Then
                        If mainMissingData Then


                            conflicts.Add("BCC-0471", _
                                          String.Format(cMissingData, breezeRecordMain.UserFriendlyItemName), _
                                          ConflictSeverity.Info, _
                                          dpaOpTime.TimestampForIndex(index), _
                                          missingDataItemArray)
                        End If
                    End If
                    If unitOnline Then
                        If pbMissingData Then
                            conflicts.Add("BCC-0472", _
                                          String.Format(cMissingData, breezeRecordPB.UserFriendlyItemName), _
                                          ConflictSeverity.Info, _
                                          dpaOpTime.TimestampForIndex(index), _
                                          missingDataItemArrayPB)
                        End If
                    End If
                End If

            End If

        Next

        Return returnValue
    End Function
#End Region

End Module
