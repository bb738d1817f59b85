' Checks the MID and CID values in hourly configuration records against a monitoring plan and adds
' a conflict for each value the plan does not support. Run goes through the records for the plan's
' ORIS and looks up each unit's op-time series. It sends MID records to RunMIDCheck and CID
' records to RunCIDCheck, and keeps only the records that raised no conflict.
' FindMIDCIDRecordPairs then pairs each remaining CID with the MIDs whose system type uses that
' component type on the first date of the series. RunMIDCIDCheck checks each pair hour by hour,
' testing that the CID belongs to the MID's system. The Boolean results report whether the checks
' could run at all (missing data, unknown unit, unexpected parameter), while findings go into the
' ConflictCollection.
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General

''' <summary>
''' The private constants are String.Format templates for conflict messages. Each {n} placeholder is
''' filled by the check that adds the matching BCC code.
''' </summary>
Module MIDandCIDCheck

    ''' <summary>
    ''' {0} is the CID value read from the hourly series. Used with BCC-0135 when the unit has no
    ''' component with that ID.
    ''' </summary>
    Private Const cCIDNotInMonPlan As String = "Component {0} is not defined in the monitoring plan."

    ''' <summary>
    ''' {0} is the MID value itself. Used with BCC-0128 when the unit has no monitoring system with
    ''' that ID.
    ''' </summary>
    Private Const cMIDNotInMonPlan As String = "Monitoring system {0} is not defined in the monitoring plan."
    ''' <summary>
    ''' {0} is the MID and {1} the CID. Used with BCC-0145 when the hour's CID is not among the
    ''' components of the hour's MID system.
    ''' </summary>
    Private Const cMIDCIDNotValid As String = "MID-CID ({0}-{1}) combination is not valid (see monitoring plan)."

    Private Const cMIDIsBlank As String = "MID is blank."
    ''' <summary>
    ''' {0} is the record's user-friendly item name, not a MID value, because the MID is blank here.
    ''' </summary>
    Private Const cMIDIsBlankButOkForIgnitionFuel As String = "{0} is blank, but this is OK for an ignition-only fuel."
    Private Const cCIDIsBlank As String = "CID is blank."

    ''' <summary>
    ''' {0} is the MID, {1} the system type code found in the plan and {2} the record's
    ''' user-friendly item name.
    ''' </summary>
    Private Const cMonSysNotAppropriate As String = _
        "Monitoring system {0} monitors '{1}', but this is not appropriate for this parameter ({2})."

    ''' <summary>
    ''' {1} is the hour's timestamp as text, so the message names the exact hour that falls outside
    ''' the system's active dates.
    ''' </summary>
    Private Const cMonSysNotActive As String = _
        "Monitoring system {0} is not active for this hour ({1})."

    Private Const cComponentNotAppropriate As String = _
        "Component {0} type is '{1}', but this is not appropriate for this parameter ({2})."
    ''' <summary>
    ''' {1} is the first enum name of the component's basis code. This template is used only when
    ''' the basis is set but is the wrong one.
    ''' </summary>
    Private Const cComponentMoistureBasisNotAppropriate As String = _
        "Component {0} has moisture basis '{1}', but this is not appropriate for this parameter ({2})."
    ''' <summary>
    ''' Used when the basis code is NA, which the CID check reports as "no moisture basis" rather
    ''' than as a wrong basis.
    ''' </summary>
    Private Const cComponentMissingMoistureBasisNotAppropriate As String = _
        "Component {0} has no moisture basis defined, but this is not appropriate for this parameter ({1})."

    ''' <summary>
    ''' Holds one MID record and one CID record from the same ORIS and unit. FindMIDCIDRecordPairs
    ''' builds these and Run passes each one to RunMIDCIDCheck.
    ''' </summary>
    Private Class MIDCIDBreezeRecordPair
        Public ReadOnly MIDRecord As BreezeHourlyConfigRecord
        Public ReadOnly CIDRecord As BreezeHourlyConfigRecord
        Public Sub New(ByVal MIDRec As BreezeHourlyConfigRecord, ByVal CIDRec As BreezeHourlyConfigRecord)
            MIDRecord = MIDRec
            CIDRecord = CIDRec
        End Sub
    End Class

    ''' <summary>
    ''' Returns False if any check could not run, for example because a series or unit was missing.
    ''' Conflicts are added to the collection whatever the return value is. Only records whose ORIS
    ''' equals the plan's ORIS are looked at.
    ''' </summary>
    Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, _
        ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean
        
        ' Each check result is combined into this with And, so one failure keeps the final result
        ' False while the other records are still checked.
        Dim retval As Boolean = True
        ' Holds the op-time series of the unit currently being processed. Consecutive records for
        ' the same unit reuse it instead of looking it up again.
        Dim dpaOpTime As IDPANumeric = Nothing
        
        ' We try to minimize the number of additional checks we have to do later, it's less confusing to the
        '   user if we only override one check with one conflict as opposed to override 10 checks w/1 conflict.
        Dim conflictFreeMIDs As New BreezeHourlyConfigDictionary
        ' Both dictionaries are keyed by ItemName. FindMIDCIDRecordPairs reads only these, so any
        ' record that already produced a conflict never reaches the pair check.
        Dim conflictFreeCIDs As New BreezeHourlyConfigDictionary

        ' Records for other ORIS codes are skipped here, and so are all non-MID/CID parameters on
        ' the next line.
        For Each breezeRec In breezeRecords.Values()
            If breezeRec.ORIS = mp.ORISCode_ Then
                If breezeRec.IsMID = True OrElse breezeRec.IsCID = True Then
                    ' Builds the op-time item name from the record's ORIS and unit with the
                    ' Unit_Time parameter, so every MID and CID on one unit shares a single key.
                    Dim opTimeKey As String = HourlyParameterFunctions.AssembleItemName( _
                        breezeRec.ORIS, breezeRec.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)

                    ' I noticed we were using a little too much memory.  There's no need to
                    '   load up the optime DPA for every record, one DPA will do.
                    If dpaOpTime Is Nothing OrElse dpaOpTime.Key <> opTimeKey Then
                        ' TryCast gives Nothing if the item is missing or is not a numeric series,
                        ' and both cases are then handled the same way below.
                        dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(opTimeKey), IDPANumeric)

                        ' dpaOpTime stays Nothing after a failed lookup, so the next record for
                        ' the same unit tries again. Each MID or CID record on a unit without op
                        ' time therefore raises its own BCC-0124.
                        If dpaOpTime Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0124", "Can't check MIDs/CIDs because unit op-time DPA is missing.", _
                                String.Format("Key={0}", breezeRec.ItemName), _
                                String.Format("OpTimeKey={0}", opTimeKey))
                            ' The record is skipped: it is neither checked nor added to the
                            ' conflict-free sets, so it also takes no part in pairing.
                            retval = False
                        End If
                    End If

                    ' If the lookup failed, the record gets no per-record check.
                    If dpaOpTime IsNot Nothing Then
                        ' A record flagged as both MID and CID takes the MID branch only.
                        If breezeRec.IsMID Then
                            Dim midConflictFound As Boolean = False
                            ' The check is called before And, so it runs even when retval is
                            ' already False.
                            retval = RunMIDCheck(mp, rawHourlyData, dpaOpTime, breezeRec, conflicts, midConflictFound) And retval
                            ' Only a record whose whole hourly series raised no conflict, not even
                            ' an Info one, goes on to pairing.
                            If midConflictFound = False Then conflictFreeMIDs.Add(breezeRec.ItemName, breezeRec)
                        ElseIf breezeRec.IsCID Then
                            Dim cidConflictFound As Boolean = False
                            ' Same pattern as the MID branch: the check always runs, and its
                            ' conflict flag decides whether the record can be paired.
                            retval = RunCIDCheck(mp, rawHourlyData, dpaOpTime, breezeRec, conflicts, cidConflictFound) And retval
                            If cidConflictFound = False Then conflictFreeCIDs.Add(breezeRec.ItemName, breezeRec)
                        End If
                    End If
                End If
            End If
        Next

        ' Stays Nothing when pairing never runs. The test further down covers both that case and
        ' an empty list.
        Dim midCidRecordPairs As List(Of MIDCIDBreezeRecordPair) = Nothing

        ' Pairing needs an op-time series, both for its first date and for the hourly loop. If no
        ' record for this ORIS found one, pairing is skipped.
        If dpaOpTime IsNot Nothing Then
            ' The pairing date comes from whichever unit's op-time series was cached last. Each
            ' pair's own unit is reloaded in the loop below.
            retval = FindMIDCIDRecordPairs(mp, dpaOpTime.BeginDate, conflictFreeCIDs, conflictFreeMIDs, midCidRecordPairs) And retval
        End If

        ' An empty list, from no conflict-free CIDs or no matching systems, adds no conflicts.
        If midCidRecordPairs IsNot Nothing AndAlso midCidRecordPairs.Count > 0 Then
            For Each midCidRecordPair As MIDCIDBreezeRecordPair In midCidRecordPairs
                ' Each pair is checked against its own unit's op-time series, which the loop
                ' above found, as only records with one are paired.
                Dim opTimeKey As String = HourlyParameterFunctions.AssembleItemName( _
                    midCidRecordPair.CIDRecord.ORIS, midCidRecordPair.CIDRecord.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
                ' Only a change of unit triggers a new lookup, so pairs on the same unit reuse the
                ' cached series.
                If dpaOpTime.Key <> opTimeKey Then dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(opTimeKey), IDPANumeric)
                ' Each pair adds conflicts to the shared collection, and its Boolean result is
                ' combined into retval.
                retval = RunMIDCIDCheck(mp, rawHourlyData, dpaOpTime, midCidRecordPair.MIDRecord, midCidRecordPair.CIDRecord, conflicts) And retval
            Next
        End If


        ' True only if every record had its op-time series, data and unit available, and every CID
        ' parameter was handled by the pairing.
        Return retval

    End Function


    ''' <summary>
    ''' Adds at most one conflict per checked hour and sets foundConflict whenever any conflict is
    ''' added. Returns False only when the MID series or the unit is missing. The caller passes an
    ''' op-time series indexed hour for hour like the MID series.
    ''' </summary>
    Private Function RunMIDCheck(ByVal mp As MonitoringPlan, ByVal rawHourlyData As DPADictionary, _
        ByVal dpaOpTime As IDPANumeric, ByVal breezeRecordMID As BreezeHourlyConfigRecord, ByVal conflicts As ConflictCollection, _
        ByRef foundConflict As Boolean) As Boolean

        ' Reset first so the early returns below report no conflict. The caller then also leaves
        ' the record out of the conflict-free set, because the early returns come before any
        ' check.
        foundConflict = False

        Dim retval As Boolean = True


        ' MID values are stored as a series of strings, one per hour of the period.
        Dim dpa As DPA(Of String) = TryCast(rawHourlyData.ItemOrNothing(breezeRecordMID.ItemName), DPA(Of String))
        If dpa Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0125", "Can't check MIDs because DPA is missing.", _
                String.Format("Key={0}", breezeRecordMID.ItemName))
            Return False
        End If

        ' Every conflict from this check points only at this MID item.
        Dim itemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(breezeRecordMID.ItemName, True, False)}

        ' MIDs are looked up in the plan through the record's unit or stack/pipe.
        Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(breezeRecordMID.UnitStackPipeID)
        If unit Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0126", String.Format("Can't check MIDs because '{0}' is not a unit.", breezeRecordMID.UnitStackPipeID), _
                String.Format("Key={0}", breezeRecordMID.ItemName))
            Return False
        End If

        ' By default every hour from index 0 to Count-1 is a candidate.
        Dim endIndex = dpa.Count - 1
        ' We cut the endIndex by 1 so we only add 1 conflict in circumstances where all the MIDs are truly the same.  
        ' This only happens if it turns out that the value of the MID on the last record at the end-of-the-quarter is 
        '   the same as that last hour's MID at the beginning of Q+1 (which we don't have here).  Obviously we have to
        '   allow all midValueBegQnext's becasue we don't have them.  That would also probably cut down one the number
        '   of problems if the CAMD Company hourly file wasn't being updated in a timely manner.

        If dpa.AreAllValuesTheSame Then
            ' When the series holds one value throughout, the hour-by-hour scan is reduced to
            ' index 0 only if the system is absent or is active for the whole span of the series.
            ' Example: a constant MID whose system ends mid-period keeps the full scan, so each
            ' operating hour after the end date gets its own BCC-0130.
            Dim ms As MonitoringSystemData = unit.FindMonSystem_(dpa.GetValue(0))
            If ms Is Nothing OrElse (ms IsNot Nothing AndAlso _
                dpa.BeginDate >= ms.BeginDateHour_ AndAlso _
                dpa.EndDate <= ms.EndDateHour_) Then
                ' With endIndex at 0, the loop below runs once and ignores op time.
                endIndex = 0    ' One check is enough.
            End If
        End If

        For intIndex = 0 To endIndex
            ' Hours whose op time is zero or missing (ValueOrZero) are skipped. In the reduced
            ' case, index 0 is checked even if the unit did not run then.
            If (dpaOpTime.GetValue_Decimal(intIndex).ValueOrZero > 0) OrElse (endIndex = 0) Then
                dim tstamp as DateTime = dpa.TimestampForIndex(intIndex)
                ' Kept apart from tstamp so the date checks below still use the real hour.
                dim tstampLogged as DateTime = tstamp   ' If there's not a conflict logged, this won't matter
                ' A reduced check stands for the whole series, so its conflict carries
                ' DateTime.MinValue instead of one hour.
                if endIndex = 0 then tstampLogged = DateTime.MinValue

                Dim mid As String = dpa.GetValue(intIndex)
                ' The lookup runs before the blank test, and its result is not used when the MID
                ' is blank.
                Dim ms As MonitoringSystemData = unit.FindMonSystem_(mid)

                ' The branches run in order: blank, not in plan, wrong system type, inactive. Only
                ' the first that applies is logged, so each hour gets at most one conflict.
                If String.IsNullOrEmpty(mid) Then
                    ' For an oil fuel that the unit burns only for ignition at that hour, a blank
                    ' MID is logged as Info instead of Serious. It still counts as a conflict and
                    ' keeps the record out of the pair checks.
                    If breezeRecordMID.IsFuelRecord AndAlso FuelCodes.IsOil(breezeRecordMID.FuelType) AndAlso _
                        unit.IsFuelForIgnitionOnly_(breezeRecordMID.FuelType, dpa.TimestampForIndex(intIndex)) Then

                        ' The ignition test uses the real hour even in the reduced case, while the
                        ' conflict still carries the logged timestamp.
                        conflicts.Add("BCC-0313", _
                            String.Format(cMIDIsBlankButOkForIgnitionFuel, breezeRecordMID.UserFriendlyItemName), _
                            ConflictSeverity.Info, _
                            tstampLogged, itemNames)
                        foundConflict = True
                    Else
                        conflicts.Add("BCC-0127", cMIDIsBlank, ConflictSeverity.Serious, _
                            tstampLogged, itemNames)
                        foundConflict = True
                    End If
                ElseIf ms Is Nothing Then
                    ' In the reduced case this is the only conflict for the whole series, because
                    ' the collapse above allows a missing system.
                    conflicts.Add("BCC-0128", String.Format(cMIDNotInMonPlan, mid), ConflictSeverity.Serious, _
                        tstampLogged, itemNames)
                    foundConflict = True
                ElseIf IsMonSysOKForParameter(ms, breezeRecordMID) = False Then
                    ' IsMonSysOKForParameter also returns False for an unexpected MID parameter,
                    ' so such a record ends up here as well, after the error message.
                    conflicts.Add("BCC-0129", _
                        String.Format(cMonSysNotAppropriate, mid, ms.SystemTypeCode.ToString, breezeRecordMID.UserFriendlyItemName), _
                        ConflictSeverity.Serious, tstampLogged, itemNames)
                    foundConflict = True
                ElseIf tstamp < ms.BeginDateHour_ OrElse tstamp > ms.EndDateHour_ Then
                    conflicts.Add("BCC-0130", String.Format(cMonSysNotActive, mid, tstamp.ToString), _
                        ConflictSeverity.Serious, tstampLogged, itemNames)
                    foundConflict = True
                End If
            End If
        Next

        ' Nothing in the loop changes retval, so reaching this point always returns True.
        Return retval

    End Function

    ''' <summary>
    ''' Maps each MID parameter to the system types the plan may use for it. Both NOx rate MIDs
    ''' need a NOX system: the PB designation is required for NOxRate_PB_MID and excluded for
    ''' NOxRate_MID. Moisture_MID also accepts H2OT systems.
    ''' </summary>
    Private Function IsMonSysOKForParameter(ByVal ms As MonitoringSystemData, ByVal breezeRecordMID As BreezeHourlyConfigRecord) As Boolean
        ' Returns True only when the system type, and for NOx rate also the designation, matches
        ' the MID parameter.
        Dim retval As Boolean
        Select Case breezeRecordMID.Parameter
            Case BreezeHourlyParameterEnum.CO2_MID
                retval = (ms.SystemTypeCode = SystemTypeCodeType.CO2)
            Case BreezeHourlyParameterEnum.Flow_MID
                retval = (ms.SystemTypeCode = SystemTypeCodeType.FLOW)
            Case BreezeHourlyParameterEnum.Gas_MID
                retval = (ms.SystemTypeCode = SystemTypeCodeType.GAS)
            Case BreezeHourlyParameterEnum.Moisture_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.H2O) OrElse _
                          (ms.SystemTypeCode = SystemTypeCodeType.H2OM) OrElse _
                          (ms.SystemTypeCode = SystemTypeCodeType.H2OT))
            Case BreezeHourlyParameterEnum.NOxppm_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.NOX) OrElse (ms.SystemTypeCode = SystemTypeCodeType.NOXC))
            Case BreezeHourlyParameterEnum.NOxRate_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.NOX) AndAlso (ms.SystemDesignationCode <> SystemDesignationCodeType.PB))
            Case BreezeHourlyParameterEnum.NOxRate_PB_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.NOX) AndAlso (ms.SystemDesignationCode = SystemDesignationCodeType.PB))
            ' Both O2 MIDs accept either a CO2 or an O2 system.
            Case BreezeHourlyParameterEnum.O2Dry_MID, BreezeHourlyParameterEnum.O2Wet_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.CO2) OrElse (ms.SystemTypeCode = SystemTypeCodeType.O2))
            Case BreezeHourlyParameterEnum.Oil_MID
                retval = ((ms.SystemTypeCode = SystemTypeCodeType.OILM) OrElse (ms.SystemTypeCode = SystemTypeCodeType.OILV))
            Case BreezeHourlyParameterEnum.SO2ppm_MID
                retval = (ms.SystemTypeCode = SystemTypeCodeType.SO2)
            ' An unexpected parameter raises BCC-0131 and returns False. RunMIDCheck then also
            ' logs BCC-0129 for that hour.
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0131", "Unexpected BreezeHourly MID record.", _
                    "Key=" + breezeRecordMID.ItemName, "MID=" + ms.MID_, "Param=" + ms.SystemTypeCode.ToString)
                retval = False
        End Select

        Return retval
    End Function

    ''' <summary>
    ''' Works like RunMIDCheck, but components are looked up without dates. A constant series is
    ''' therefore always reduced to a single check at index 0, whatever the plan says.
    ''' </summary>
    Private Function RunCIDCheck(ByVal mp As MonitoringPlan, ByVal rawHourlyData As DPADictionary, _
        ByVal dpaOpTime As IDPANumeric, ByVal breezeRecordCID As BreezeHourlyConfigRecord, ByVal conflicts As ConflictCollection, _
        ByRef foundConflict As Boolean) As Boolean

        foundConflict = False
        Dim retval As Boolean = True

        ' CID values are a string series indexed by hour, like the MID series.
        Dim dpa As DPA(Of String) = TryCast(rawHourlyData.ItemOrNothing(breezeRecordCID.ItemName), DPA(Of String))
        If dpa Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0132", "Can't check CIDs because DPA is missing.", _
                String.Format("Key={0}", breezeRecordCID.ItemName))
            Return False
        End If

        ' Conflicts point only at this CID item.
        Dim itemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(breezeRecordCID.ItemName, True, False)}

        ' Returns False without a conflict when the unit is missing, so the record is also kept
        ' out of pairing.
        Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(breezeRecordCID.UnitStackPipeID)
        If unit Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0133", String.Format("Can't check CIDs because '{0}' is not a unit.", breezeRecordCID.UnitStackPipeID), _
                String.Format("Key={0}", breezeRecordCID.ItemName))
            Return False
        End If

        Dim endIndex = dpa.Count - 1
        ' We cut the endIndex by 1 so we only add 1 conflict in circumstances where all the MIDs are truly the same.  
        ' This only happens if it turns out that the value of the MID on the last record at the end-of-the-quarter is 
        '   the same as that last hour's MID at the beginning of Q+1 (which we don't have here).  Obviously we have to
        '   allow all midValueBegQnext's becasue we don't have them.  That would also probably cut down one the number
        '   of problems if the CAMD Company hourly file wasn't being updated in a timely manner.

        If dpa.AreAllValuesTheSame Then
            ' No date test is needed here, because every check below depends only on the CID
            ' value.
            endIndex = 0    ' One check is enough.
        End If

        For intIndex = 0 To endIndex
            ' Same op-time rule as the MID check: non-operating hours are skipped unless the
            ' series was reduced to one check.
            If (dpaOpTime.GetValue_Decimal(intIndex).ValueOrZero > 0) OrElse (endIndex = 0) Then
                Dim tstamp As DateTime = dpa.TimestampForIndex(intIndex)
                ' Nothing gives DateTime's default value, so a reduced conflict carries that
                ' default instead of a real hour. Nothing below in this check reads tstamp for
                ' dates.
                If endIndex = 0 Then tstamp = Nothing
                Dim cid As String = dpa.GetValue(intIndex)
                ' FindComponent_ receives no date, so whether a component is found cannot depend
                ' on the hour.
                Dim component As ComponentData = unit.FindComponent_(cid)
                ' Tests run in order: blank, not in plan, wrong type, wrong or missing basis. Only
                ' the first failure is logged for the hour.
                If String.IsNullOrEmpty(cid) Then
                    ' There is a special exception for flow and CID is "Blank"
                    Dim isNotFlowCID As Boolean = (breezeRecordCID.Parameter <> BreezeHourlyParameterEnum.Flow_CID)

                    ' A blank CID on Flow_CID is logged as OnlineWarning rather than
                    ' Serious. It still counts as a conflict, so the record stays out of the pair
                    ' checks.
                    Dim severity As ConflictSeverity = ConflictSeverity.Serious
                    If isNotFlowCID = False Then                        
                        severity = ConflictSeverity.OnlineWarning
                    End If

                    ' The same code BCC-0134 is used for every parameter; only the severity
                    ' differs for Flow_CID.
                    conflicts.Add("BCC-0134", cCIDIsBlank, severity, tstamp, itemNames)
                    foundConflict = True
                ElseIf component Is Nothing Then
                    ' In the reduced case, a single conflict covers the whole period.
                    conflicts.Add("BCC-0135", _
                        String.Format(cCIDNotInMonPlan, cid), ConflictSeverity.Serious, tstamp, itemNames)
                    foundConflict = True
                ElseIf IsComponentOKForParameter(component, breezeRecordCID) = False Then
                    ' IsComponentOKForParameter also returns False for an unexpected CID
                    ' parameter, so such a record lands here after BCC-0139 is raised.
                    conflicts.Add("BCC-0136", _
                        String.Format(cComponentNotAppropriate, cid, component.ComponentTypeCode.ToString, breezeRecordCID.UserFriendlyItemName), _
                        ConflictSeverity.Serious, tstamp, itemNames)
                    foundConflict = True
                ElseIf IsComponentMoistureBasisOKForParameter(component, breezeRecordCID) = False Then
                    ' BasisCode NA is treated as no basis defined and gets its own message.
                    ' Moisture_CID requires NA, so this branch never sees a Moisture_CID component
                    ' with NA.
                    If component.BasisCode <> BasisCodeType.NA Then
                        ' The basis is shown by name through FirstEnumName instead of its numeric
                        ' value.
                        conflicts.Add("BCC-0137", _
                            String.Format(cComponentMoistureBasisNotAppropriate, cid, FirstEnumName(component.BasisCode), breezeRecordCID.UserFriendlyItemName), _
                            ConflictSeverity.Serious, tstamp, itemNames)
                        foundConflict = True
                    Else
                        ' An NA basis on a non-Moisture CID means no basis was defined, so
                        ' BCC-0138 is logged instead of BCC-0137.
                        conflicts.Add("BCC-0138", _
                            String.Format(cComponentMissingMoistureBasisNotAppropriate, cid, breezeRecordCID.UserFriendlyItemName), _
                            ConflictSeverity.Serious, tstamp, itemNames)
                        foundConflict = True

                    End If
                End If
            End If
        Next

        ' retval is never changed after the early returns, so this always returns True.
        Return retval

    End Function


    ''' <summary>
    ''' Matches the component type to the CID parameter. The PB and Sys2 variants need the same
    ''' component type as their base parameter. Example: CO2_PB_CID needs a CO2 component, just like
    ''' CO2_CID.
    ''' </summary>
    Private Function IsComponentOKForParameter(ByVal c As ComponentData, ByVal breezeRecordCID As BreezeHourlyConfigRecord) As Boolean
        Dim retval As Boolean
        Select Case breezeRecordCID.Parameter
            ' CO2_CID and CO2_PB_CID both require a CO2 component.
            Case BreezeHourlyParameterEnum.CO2_CID, BreezeHourlyParameterEnum.CO2_PB_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.CO2)
            Case BreezeHourlyParameterEnum.Flow_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.FLOW)
            Case BreezeHourlyParameterEnum.Moisture_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.H2O)
            Case BreezeHourlyParameterEnum.NOxppm_CID, BreezeHourlyParameterEnum.NOxppm_Sys2_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.NOX)
            ' All four O2 CID parameters need an O2 component. The dry or wet basis is checked
            ' separately in IsComponentMoistureBasisOKForParameter.
            Case BreezeHourlyParameterEnum.O2Dry_CID, BreezeHourlyParameterEnum.O2Dry_PB_CID, _
                 BreezeHourlyParameterEnum.O2Wet_CID, BreezeHourlyParameterEnum.O2Wet_PB_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.O2)
            Case BreezeHourlyParameterEnum.SO2ppm_CID
                retval = (c.ComponentTypeCode = ComponentTypeCodeType.SO2)
            ' An unexpected parameter raises BCC-0139 and returns False. The caller also logs
            ' BCC-0136, so the record cannot be paired.
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0139", "Unexpected BreezeHourly CID record.", _
                    "Key=" + breezeRecordCID.ItemName, "CID=" + c.CID_, "ComponentType=" & c.ComponentTypeCode)
                retval = False
        End Select

        Return retval
    End Function

    ''' <summary>
    ''' Runs only after the component type has passed. O2Dry CIDs need a dry basis and O2Wet CIDs a
    ''' wet one, each also allowing DefaultNoMissing. Flow_CID needs wet and Moisture_CID needs NA.
    ''' The NOx, SO2 and CO2 CIDs take wet or dry.
    ''' </summary>
    Private Function IsComponentMoistureBasisOKForParameter(ByVal c As ComponentData, ByVal breezeRecordCID As BreezeHourlyConfigRecord) As Boolean
        ' Runs only after the component type has passed, so it sees only components of the right
        ' type. The Select below sets each parameter's allowed basis codes.
        Dim retval As Boolean
        Select Case breezeRecordCID.Parameter
            Case BreezeHourlyParameterEnum.NOxppm_CID, BreezeHourlyParameterEnum.NOxppm_Sys2_CID, _
                 BreezeHourlyParameterEnum.SO2ppm_CID, BreezeHourlyParameterEnum.CO2_CID, _
                 BreezeHourlyParameterEnum.CO2_PB_CID
                retval = ((c.BasisCode = BasisCodeType.WetBasis) OrElse (c.BasisCode = BasisCodeType.DryBasis))
            Case BreezeHourlyParameterEnum.Flow_CID
                retval = (c.BasisCode = BasisCodeType.WetBasis)
            Case BreezeHourlyParameterEnum.O2Dry_CID, BreezeHourlyParameterEnum.O2Dry_PB_CID
                retval = ((c.BasisCode = BasisCodeType.DryBasis) OrElse (c.BasisCode = BasisCodeType.DefaultNoMissing))
            Case BreezeHourlyParameterEnum.O2Wet_CID, BreezeHourlyParameterEnum.O2Wet_PB_CID
                retval = ((c.BasisCode = BasisCodeType.WetBasis) OrElse (c.BasisCode = BasisCodeType.DefaultNoMissing))
            Case BreezeHourlyParameterEnum.Moisture_CID
                retval = (c.BasisCode = BasisCodeType.NA)
            ' An unexpected parameter raises BCC-0140 and returns False. In the CID check that
            ' leads to BCC-0137 or BCC-0138, depending on the basis.
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0140", "Unexpected BreezeHourly CID record.", _
                    "Key=" + breezeRecordCID.ItemName, "CID=" + c.CID_, "ComponentType=" & c.ComponentTypeCode)
                retval = False
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Pairs each conflict-free CID with conflict-free MIDs of the same ORIS and unit. A pair is
    ''' added only when the unit has a system of the given type that uses the component type, and
    ''' where given the basis, as of firstDateInQtr. One CID can pair with several MIDs. Returns
    ''' False only for an unexpected CID parameter.
    ''' </summary>
    Private Function FindMIDCIDRecordPairs(ByVal mp As MonitoringPlan, ByVal firstDateInQtr As Date, _
        ByVal breezeCIDRecords As BreezeHourlyConfigDictionary, _
        ByVal breezeMIDRecords As BreezeHourlyConfigDictionary, _
        ByRef midCidRecordPairs As List(Of MIDCIDBreezeRecordPair)) As Boolean

        Dim retval As Boolean = True
        ' The list is always created, so the caller gets an empty list rather than Nothing when
        ' nothing matches.
        midCidRecordPairs = New List(Of MIDCIDBreezeRecordPair)

        For Each breezeCidRecord As BreezeHourlyConfigRecord In breezeCIDRecords.Values
            Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(breezeCidRecord.UnitStackPipeID)
            ' A unit not in the plan was already reported by the CID check and has no pairs.
            If unit Is Nothing Then Continue For
            ' We have to make sure the MID parameter that matches the CID parameter is not missing.
            Dim breezeMidRecord As BreezeHourlyConfigRecord = Nothing

            ' Each Case looks up the matching MID parameters by ORIS, unit and parameter. If a MID
            ' is absent from the conflict-free set, ItemOrNothing returns Nothing and no pair is
            ' added.
            Select Case breezeCidRecord.Parameter
                ' A CO2 CID can pair twice: with CO2_MID through a CO2 system, and with
                ' NOxRate_MID through a non-PB NOX system that uses a CO2 component.
                Case BreezeHourlyParameterEnum.CO2_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.CO2_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.CO2, _
                            MonSysFilter.Default, ComponentTypeCodeType.CO2, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If

                    ' The same variable is reused for each candidate MID. Each lookup replaces the
                    ' previous one, and the earlier pair is already in the list.
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.DisallowPB, ComponentTypeCodeType.CO2, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' The PB CO2 CID pairs only with the PB NOx rate MID, through a PB-only NOX
                ' system.
                Case BreezeHourlyParameterEnum.CO2_PB_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_PB_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.AllowOnlyPB, ComponentTypeCodeType.CO2, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' A flow CID pairs only with Flow_MID through a FLOW system that uses a FLOW
                ' component.
                Case BreezeHourlyParameterEnum.Flow_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.Flow_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.FLOW, _
                            MonSysFilter.Default, ComponentTypeCodeType.FLOW, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                Case BreezeHourlyParameterEnum.Moisture_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.Moisture_MID, Nothing)
                    ' H2OM with H2O is tried first, and H2OT with LOADLEVEL only when that
                    ' fails, so at most one pair is added.
                    If breezeMidRecord IsNot Nothing Then
                        If unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.H2OM, _
                            MonSysFilter.Default, ComponentTypeCodeType.H2O, Nothing) Then

                            midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                        ElseIf unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.H2OT, _
                            MonSysFilter.Default, ComponentTypeCodeType.LOADLEVEL, Nothing) Then

                            midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                        End If
                    End If
                ' The NOx ppm CID can pair twice: with NOxRate_MID through a non-PB NOX system,
                ' and with NOxppm_MID through any NOX system. Both require a NOX component.
                Case BreezeHourlyParameterEnum.NOxppm_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.DisallowPB, ComponentTypeCodeType.NOX, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxppm_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.Default, ComponentTypeCodeType.NOX, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' The second-system NOx ppm CID pairs only with NOxRate_PB_MID, and requires a PB
                ' NOX system.
                Case BreezeHourlyParameterEnum.NOxppm_Sys2_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_PB_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.AllowOnlyPB, ComponentTypeCodeType.NOX, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' The O2Dry cases ask for a dry-basis component and the O2Wet cases for a
                ' wet-basis one.
                Case BreezeHourlyParameterEnum.O2Dry_CID
                    ' O2Dry_CID can pair with up to four MIDs: NOx rate (non-PB), CO2, Moisture
                    ' through an H2O system, and O2Dry. Each needs a dry-basis O2 component in
                    ' that system type.
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.DisallowPB, ComponentTypeCodeType.O2, BasisCodeType.DryBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.CO2_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.CO2, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.DryBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.Moisture_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.H2O, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.DryBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.O2Dry_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.O2, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.DryBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' The PB dry O2 CID pairs only with NOxRate_PB_MID, through a PB NOX system that
                ' uses a dry-basis O2 component.
                Case BreezeHourlyParameterEnum.O2Dry_PB_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_PB_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.AllowOnlyPB, ComponentTypeCodeType.O2, BasisCodeType.DryBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' Mirrors O2Dry_CID, with the same four MIDs, but each requires a wet-basis O2
                ' component and the last MID is O2Wet_MID.
                Case BreezeHourlyParameterEnum.O2Wet_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.DisallowPB, ComponentTypeCodeType.O2, BasisCodeType.WetBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.CO2_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.CO2, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.WetBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.Moisture_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.H2O, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.WetBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.O2Wet_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.O2, _
                            MonSysFilter.Default, ComponentTypeCodeType.O2, BasisCodeType.WetBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' The PB wet O2 CID pairs only with NOxRate_PB_MID, through a PB NOX system that
                ' uses a wet-basis O2 component.
                Case BreezeHourlyParameterEnum.O2Wet_PB_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.NOxRate_PB_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.NOX, _
                            MonSysFilter.AllowOnlyPB, ComponentTypeCodeType.O2, BasisCodeType.WetBasis) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' An SO2 CID pairs only with SO2ppm_MID, through an SO2 system that uses an SO2
                ' component.
                Case BreezeHourlyParameterEnum.SO2ppm_CID
                    breezeMidRecord = breezeMIDRecords.ItemOrNothing(breezeCidRecord.ORIS, breezeCidRecord.UnitStackPipeID, _
                        BreezeHourlyParameterEnum.SO2ppm_MID, Nothing)
                    If breezeMidRecord IsNot Nothing AndAlso _
                        unit.DoesMonSystemTypeUseComponentType_(firstDateInQtr, SystemTypeCodeType.SO2, _
                            MonSysFilter.Default, ComponentTypeCodeType.SO2, Nothing) Then

                        midCidRecordPairs.Add(New MIDCIDBreezeRecordPair(breezeMidRecord, breezeCidRecord))
                    End If
                ' A CID parameter not listed above raises BCC-0142 and makes the result False. The
                ' other CIDs are still paired.
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0142", "Unexpected BreezeHourly CID record.", _
                        "Key=" + breezeCidRecord.ItemName)
                    retval = False
            End Select
        Next

        Return retval

    End Function

    ''' <summary>
    ''' For each checked hour, looks up the components of the MID's system at that hour and logs
    ''' BCC-0145 when the CID is not among them. Returns False only when the unit or a series is
    ''' missing. The op-time series is indexed hour for hour like the CID series.
    ''' </summary>
    Private Function RunMIDCIDCheck(ByVal mp As MonitoringPlan, ByVal rawHourlyData As DPADictionary, _
   ByVal dpaOpTime As IDPANumeric, ByVal breezeRecordMID As BreezeHourlyConfigRecord, _
   ByVal breezeRecordCID As BreezeHourlyConfigRecord, ByVal conflicts As ConflictCollection) As Boolean

        Dim retval As Boolean = True

        Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(breezeRecordCID.UnitStackPipeID)
        If unit Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0143", _
                String.Format("Can't check MIDs and CIDs because '{0}' is not a unit.", breezeRecordCID.UnitStackPipeID), _
                String.Format("Key={0}", breezeRecordCID.ItemName))
            Return False
        End If

        ' A missing item gives Nothing here, which the test below catches.
        Dim dpaCID As DPA(Of String) = DirectCast(rawHourlyData.ItemOrNothing(breezeRecordCID.ItemName), DPA(Of String))
        Dim dpaMID As DPA(Of String) = DirectCast(rawHourlyData.ItemOrNothing(breezeRecordMID.ItemName), DPA(Of String))
        If dpaCID Is Nothing OrElse dpaMID Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0144", "Can't check MID-CID data because DPA is missing.", _
                String.Format("CIDKey={0}", breezeRecordCID.ItemName), _
                String.Format("MIDKey={0}", breezeRecordMID.ItemName))

            Return False
        End If

        ' A pair is reduced to a single check only when both series hold one value each for the
        ' whole period.
        Dim entireQtrSameCID As Boolean = dpaCID.AreAllValuesTheSame
        Dim entireQtrSameMID As Boolean = dpaMID.AreAllValuesTheSame

        ' A mismatch conflict names both the CID and the MID item.
        Dim itemNameForCIDandMID() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(breezeRecordCID.ItemName, True, False), _
             New OneConflict.OneConflictItemName(breezeRecordMID.ItemName, True, False)}

        Dim itemNameForCID() As OneConflict.OneConflictItemName = _
           {New OneConflict.OneConflictItemName(breezeRecordCID.ItemName, True, False)}

        ' The CID series' length sets the bound, and the same index is read from the MID and
        ' op-time series.
        Dim endIndex = dpaCID.Count - 1
        ' We cut the endIndex by 1 so we only add 1 conflict in circumstances where all the MIDs are truly the same.  
        ' This only happens if it turns out that the value of the MID on the last record at the end-of-the-quarter is 
        '   the same as that last hour's MID at the beginning of Q+1 (which we don't have here).  Obviously we have to
        '   allow all midValueBegQnext's becasue we don't have them.  That would also probably cut down one the number
        '   of problems if the CAMD Company hourly file wasn't being updated in a timely manner.

        If entireQtrSameCID Then
            ' Example: the CID is constant but the MID changes partway through, so every operating
            ' hour is checked against the system active in that hour.
            If entireQtrSameMID Then
                endIndex = 0    ' One check is enough.
            End If
        End If

        For intIndex = 0 To endIndex
            ' Non-operating hours are skipped unless the pair was reduced to index 0.
            If (dpaOpTime.GetValue_Decimal(intIndex).ValueOrZero > 0) OrElse (endIndex = 0) Then
                Dim tstamp As DateTime = dpaCID.TimestampForIndex(intIndex)
                Dim tstampTolog As DateTime = tstamp
                ' A reduced check logs DateTime's default value, but the component lookup below
                ' still uses the real first hour.
                If endIndex = 0 Then tstampTolog = Nothing
                Dim mid As String = dpaMID.GetValue(intIndex)
                Dim cid As String = dpaCID.GetValue(intIndex)

                ' An hour where IsStringNZS returns True for either value is skipped without a
                ' conflict.
                If StringRoutines.IsStringNZS(mid) = False AndAlso StringRoutines.IsStringNZS(cid) = False Then

                    ' The component list depends on the hour, so a CID that belongs to the system
                    ' only at some dates fails outside those dates.
                    Dim components() As ComponentData = unit.FindComponentsInMonSystem_(mid, tstamp)
                    Dim matchFound As Boolean = False
                    ' Linear search that stops at the first component whose CID_ equals the hour's
                    ' CID.
                    For Each c As ComponentData In components
                        If c.CID_ = cid Then
                            matchFound = True
                            Exit For
                        End If
                    Next

                    ' At most one conflict per checked hour. In the reduced case, one conflict
                    ' covers the whole period.
                    If matchFound = False Then
                        conflicts.Add("BCC-0145", String.Format(cMIDCIDNotValid, mid, cid), ConflictSeverity.Serious, _
                            tstampTolog, itemNameForCIDandMID)
                    End If

                End If

            End If

        Next

        ' retval is never changed after the early returns, so reaching here always returns True.
        Return retval

    End Function


End Module
