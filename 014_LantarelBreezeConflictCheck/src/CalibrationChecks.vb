' Runs independent conflict checks over a quarter's daily calibration and interference QA records.
' Each record is compared with the other records, with the monitoring plan, and with raw hourly
' data. Every public *_Run function takes the QA list and a CalConflictList and appends coded
' conflicts to that list. Problems with the inputs themselves are raised through MessageRaising
' and show in the Boolean each function returns. A Nothing QA list never produces conflicts, and
' the functions that need a plan return False without one. The checks share no state: each builds
' its own per-call caches, mostly keyed by "USPID:CID", and the private helpers serve only these
' runs.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.General
Imports Lantarel.Common.CedarAxBridge

''' <summary>
''' The module holds only functions. Every cache is a local of one call, so no check reads another's
''' results and repeated calls start clean.
''' </summary>
Public Module CalibrationChecks

#Region "04 Upscale Checks (OG)"

    ''' <summary>
    ''' Checks for duplicate information in the QA data.
    ''' </summary>
    Public Function DuplicateCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Groups records that share minute, unit, component, affected parameter, test kind and
        ' analyzer scale. Within each group, it reports every record whose zero or upscale
        ' injection is matched by another record's injection at the same level. Status is never
        ' lowered, so the result is always True and duplicates appear only as conflicts.
        Dim status As Boolean = True

        If rawQAData Is Nothing Then
            ' Nothing to check.
            Return status
        End If

        Dim key As String
        Dim currKey As String

        Dim resultDict As Dictionary(Of String, List(Of IDailyQAData))
        resultDict = New Dictionary(Of String, List(Of IDailyQAData))
        For Each dailyQACal In rawQAData
            If dailyQACal.IsCalibrationTest Then
                ' The yyyyMMddHHmm format cuts RecordTime to the minute, so two tests in the same
                ' minute but different seconds share a key. The CAL or INT token keeps a
                ' calibration and an interference test in the same minute in separate groups.
                key = String.Format("{0:yyyyMMddHHmm}:{1}:{2}:{3}:CAL:{4}", _
                                             dailyQACal.RecordTime, _
                                             dailyQACal.USPID, _
                                             dailyQACal.CID, _
                                             dailyQACal.AffectedPID, _
                                             dailyQACal.AnalyzerScale.ToString())
            Else
                key = String.Format("{0:yyyyMMddHHmm}:{1}:{2}:{3}:INT:{4}", _
                                             dailyQACal.RecordTime, _
                                             dailyQACal.USPID, _
                                             dailyQACal.CID, _
                                             dailyQACal.AffectedPID, _
                                             dailyQACal.AnalyzerScale.ToString())
            End If
            ' The first record for a key creates its list and later ones append, so each list
            ' keeps the input order of its records.
            If Not resultDict.ContainsKey(key) Then
                resultDict.Add(key, New List(Of IDailyQAData))
            End If
            resultDict(key).Add(dailyQACal)
        Next

        ' These one-element entry lists are built once per call and passed to every duplicate
        ' conflict this call adds, at their own level.
        Dim zeroDuplicateEntry As New List(Of CalAffectedEntry)
        zeroDuplicateEntry.Add(CalAffectedEntry.ZeroDuplicate)
        Dim upscaleDuplicateEntry As New List(Of CalAffectedEntry)
        upscaleDuplicateEntry.Add(CalAffectedEntry.UpscaleDuplicate)

        For Each currKey In resultDict.Keys

            Dim testList As List(Of IDailyQAData) = resultDict(currKey)

            ' A group of one cannot hold a duplicate. In a group of n records, each record is
            ' compared with the other n-1. So a duplicated pair yields two conflicts, one for each
            ' record, each naming the other as its match. Example: A, B and C, all with zero
            ' injections, give three BCC-0345 conflicts, each listing the other two.
            If testList.Count > 1 Then

                For Each currRecord As IDailyQAData In testList

                    Dim zeroMatches As New List(Of IDailyQAData)
                    Dim upscaleMatches As New List(Of IDailyQAData)

                    For Each matchRecord As IDailyQAData In testList
                        ' Identity comparison leaves out only the record itself; records that are
                        ' equal in value but distinct objects are still compared.
                        If Not currRecord Is matchRecord Then

                            ' Zero and upscale are judged separately. Two records clash at a level
                            ' only when both carry an injection record at that level. So a
                            ' zero-only record and an upscale-only record under the same key raise
                            ' nothing.
                            If currRecord.HasZeroInjectionRecord AndAlso matchRecord.HasZeroInjectionRecord Then
                                zeroMatches.Add(matchRecord)
                            End If

                            If currRecord.HasUpscaleInjectionRecord AndAlso matchRecord.HasUpscaleInjectionRecord Then
                                upscaleMatches.Add(matchRecord)
                            End If

                        End If
                    Next

                    ' Matches are gathered before any Add, so each record gives at most one zero
                    ' conflict and one upscale conflict, however many matches it has. The gathered
                    ' records go with the conflict as its related records.
                    If zeroMatches.Count > 0 Then
                        conflicts.Add("BCC-0345", "Duplicate Zero injection found.", CalConflictSeverity.Serious, currRecord, _
                                    zeroDuplicateEntry, zeroMatches)
                    End If
                    If upscaleMatches.Count > 0 Then
                        conflicts.Add("BCC-0346", "Duplicate Upscale injection found.", CalConflictSeverity.Serious, currRecord, _
                                    upscaleDuplicateEntry, upscaleMatches)
                    End If
                Next

            End If

        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks if the analyzer codes indicate that the component is online or not.
    ''' </summary>
    Public Function OnlineStatusCheck_Run(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawQAData As List(Of IDailyQAData), ByVal rawHourlyData As DPADictionary, ByVal conflicts As CalConflictList) As Boolean

        ' Works in two phases. First it indexes the raw hourly data per unit: an operating-time
        ' series, plus the per-hour component ID series of each daily-calibratable component.
        ' Then, for each QA record, it finds the unit's operating time around the test and
        ' compares it with the record's offline flag. When the unit has a NOX bypass system, it
        ' first asks the bypass helper. Missing or mistyped hourly items lower status but never
        ' stop the scan.
        Dim status As Boolean = True

        ' Bypass systems are looked up at the first date and at this last instant. A system that
        ' exists at either end of the quarter therefore counts for every record in it.
        Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        ' Messages for this check.
        Dim zeroEntry As New List(Of CalAffectedEntry)
        zeroEntry.Add(CalAffectedEntry.ZeroOnline)
        Dim upscaleEntry As New List(Of CalAffectedEntry)
        upscaleEntry.Add(CalAffectedEntry.UpscaleOnline)

        ' Both guards return False before any record is examined, so no conflicts are added in
        ' these cases.
        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "BCC-0347", _
                                        "Unable to determine calibration online status without location IDs in monitoring plan.")
            Return False
        End If
        ' Setup hourly data lookup for usp operating time.
        If rawHourlyData Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "BCC-0348", _
                      "Unable to determine calibration online status without raw hourly data.")
            Return False
        End If

        ' Setup a quick lookup of total raw operation time for the unit stack.
        Dim opTimeDict As New Dictionary(Of String, IDPANumeric)
        ' opTimeDict maps a unit ID to its numeric hourly operating-time series, and only units
        ' whose item exists and is numeric get an entry. pollutantDict maps a unit ID to the
        ' string series whose hourly values are component IDs. A record's CID is compared with
        ' these values to decide whether its component was the one reporting in the chosen hour.
        Dim pollutantDict As New Dictionary(Of String, List(Of DPA(Of String)))

        ' Item names are assembled from the plan code, the unit ID and a parameter. The bypass
        ' helper builds its keys the same way, so both lookups address the same dictionary
        ' entries.
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()

            Dim key As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Unit_Time, Nothing)
            ' The key must exist and its value must not be Nothing; a key holding Nothing is
            ' handled like a missing one and gives BCC-0350.
            If rawHourlyData.ContainsKey(key) AndAlso Not rawHourlyData.ItemOrNothing(key) Is Nothing Then
                Dim valueSet As IDPANumeric = TryCast(rawHourlyData(key), IDPANumeric)
                ' The item is present but is not a numeric series. The unit gets no operating
                ' entry, so each of its QA records later falls to the BCC-0351 warning.
                If valueSet Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0349", _
                                    String.Format("Unable to convert '{0}' to IDPANumeric.", key))
                    status = False
                Else
                    ' Dictionary.Add throws ArgumentException if the plan lists the same unit ID
                    ' twice, because each unit ID may have only one operating series.
                    opTimeDict.Add(usp.ID_(), valueSet)
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0350", _
                                            String.Format("Unable to find operating data for usp {0}.", usp.ID_()), _
                                            "Key=" & key)
                status = False
            End If

            ' The component pass runs even when the unit's operating series was missing. Only the
            ' QA phase ignores units without operating data.
            For Each comp As ComponentData In usp.ComponentData()

                ' Only components flagged as daily-calibratable add series. The Select maps the
                ' type, and for O2 the basis, to the hourly parameter whose values are component
                ' IDs; DP and FLOW both use AVGSPEED. An unlisted type, or O2 with another basis,
                ' stays Unknown and is skipped by the test below.
                If comp.CanBeCalibratedDaily_ Then
                    Dim parameterCode As BreezeHourlyParameterEnum = BreezeHourlyParameterEnum.Unknown

                    Select Case comp.ComponentTypeCode
                        Case ComponentTypeCodeType.NOX
                            parameterCode = BreezeHourlyParameterEnum.NOXCNC
                        Case ComponentTypeCodeType.O2
                            Select Case comp.BasisCode
                                Case BasisCodeType.H, BasisCodeType.B, BasisCodeType.D
                                    parameterCode = BreezeHourlyParameterEnum.O2CNC
                                Case BasisCodeType.W
                                    parameterCode = BreezeHourlyParameterEnum.O2WCNC
                            End Select
                        Case ComponentTypeCodeType.CO2
                            parameterCode = BreezeHourlyParameterEnum.CO2CNC
                        Case ComponentTypeCodeType.SO2
                            parameterCode = BreezeHourlyParameterEnum.SO2CNC
                        Case ComponentTypeCodeType.PM
                            parameterCode = BreezeHourlyParameterEnum.PMCNC
                        Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW
                            parameterCode = BreezeHourlyParameterEnum.AVGSPEED
                        Case ComponentTypeCodeType.H2O
                            parameterCode = BreezeHourlyParameterEnum.H2OPCT
                    End Select

                    ' The key is rebuilt for the mapped parameter before the Unknown test. An
                    ' Unknown key is therefore assembled but never looked up.
                    key = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), parameterCode, Nothing)
                    If parameterCode <> BreezeHourlyParameterEnum.Unknown AndAlso _
                        rawHourlyData.ContainsKey(key) AndAlso Not rawHourlyData.ItemOrNothing(key) Is Nothing Then

                        ' TryCast yields Nothing when the item is not a string series. Such a
                        ' component adds nothing, and listOfDPAs stays Nothing for the wet O2
                        ' step.
                        Dim dpaCID As DPA(Of String) = TryCast(rawHourlyData(key), DPA(Of String))
                        Dim listOfDPAs As List(Of DPA(Of String)) = Nothing
                        If Not dpaCID Is Nothing Then
                            ' The unit's list is created the first time the unit has a string
                            ' series. A unit with none never gets a pollutantDict entry, which
                            ' later leaves componentIsAssociated at True for its records.
                            If pollutantDict.ContainsKey(usp.ID_()) Then
                                listOfDPAs = pollutantDict.Item(usp.ID_())
                            Else
                                listOfDPAs = New List(Of DPA(Of String))
                                pollutantDict.Add(usp.ID_(), listOfDPAs)
                            End If
                            listOfDPAs.Add(dpaCID)
                        End If

                        ' Add second (wet) parameter if basis was wet/dry.
                        If parameterCode = BreezeHourlyParameterEnum.O2CNC AndAlso comp.BasisCode = BasisCodeType.B Then
                            ' Basis B is the only one that reads two series: O2CNC from the
                            ' mapping above and O2WCNC here. A match of the record's CID in either
                            ' one marks the component as associated.
                            key = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.O2WCNC, Nothing)
                            If rawHourlyData.ContainsKey(key) AndAlso Not rawHourlyData.ItemOrNothing(key) Is Nothing Then

                                dpaCID = TryCast(rawHourlyData(key), DPA(Of String))
                                If Not dpaCID Is Nothing Then
                                    ' listOfDPAs is still Nothing here when the first series above
                                    ' was not a string series; the unit's list is then taken from
                                    ' pollutantDict when an earlier component made one.
                                    If Not listOfDPAs Is Nothing OrElse pollutantDict.TryGetValue(usp.ID_(), listOfDPAs) Then
                                        listOfDPAs.Add(dpaCID)
                                    Else
                                        ' This branch is reached only when the unit has no list
                                        ' yet, so registering it here keeps exactly one list per
                                        ' unit.
                                        listOfDPAs = New List(Of DPA(Of String))
                                        pollutantDict.Add(usp.ID_(), listOfDPAs)
                                        listOfDPAs.Add(dpaCID)
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            Next

        Next

        ' Without QA records the hourly indexing above has still run, so its warnings and any
        ' lowered status are still returned.
        If rawQAData Is Nothing Then
            Return status
        End If

        For Each rawQACal As IDailyQAData In rawQAData

            ' hasBypassStack and qaUSP keep their defaults for a record whose unit has no
            ' operating series. For such records the bypass helper is never called.
            Dim hasBypassStack As Boolean = False

            Dim uspTotalOpTime As New TermiteDecimal
            ' componentIsAssociated stays True unless the unit has component series to compare
            ' against. So an unknown association never blocks the offline conflict below.
            Dim componentIsAssociated As Boolean = True ' Default to true for zero injection.
            Dim qaUSP As IUnitStackPipe = Nothing

            ' Backward looking will take the minimum of the current or previous hour.
            ' Forward looking will take the minimum of the current or the following hour.
            ' Only backward looking will be checked now.

            If opTimeDict.ContainsKey(rawQACal.USPID) Then
                ' The unit is found from the plan only for units that have operating data, and its
                ' NOX bypass systems are checked at both quarter ends.
                qaUSP = mp.FindUnitStackPipe_(rawQACal.USPID)
                ' This is True when a NOX bypass system exists at either end of the quarter.
                hasBypassStack = Not qaUSP.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) Is Nothing _
                    OrElse Not qaUSP.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateTimeInQuarter) Is Nothing
                Dim timeValues As IDPANumeric = opTimeDict(rawQACal.USPID)
                ' The operating time at the summary hour is the starting value. The steps below
                ' may replace it with a smaller value from another hour.
                uspTotalOpTime = timeValues.GetValue_Decimal(rawQACal.SummaryTime)
                ' backwardIndex picks the other hour to weigh: RecordTime's hour when it differs
                ' from the summary hour, otherwise the hour of an injection end outside the
                ' summary hour. For a calibration, the upscale end is tested after the zero end,
                ' so when both lie outside the summary hour the upscale hour wins. A value of -1
                ' means there is no other hour.
                Dim backwardIndex As Integer = -1
                Dim summaryHour As Integer = rawQACal.SummaryTime.Hour
                If rawQACal.RecordTime.Hour <> summaryHour Then
                    backwardIndex = timeValues.IndexForTimestamp(rawQACal.RecordTime)
                Else
                    ' Calibrations use their zero and upscale end stamps; interference tests use
                    ' only the interference-zero end. A test of neither kind keeps -1.
                    If rawQACal.IsCalibrationTest Then
                        Dim currTime As Nullable(Of Date) = rawQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero)
                        If currTime.HasValue Then
                            If currTime.Value.Hour <> summaryHour Then
                                backwardIndex = timeValues.IndexForTimestamp(currTime.Value)
                            End If
                        End If
                        currTime = rawQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale)
                        If currTime.HasValue Then
                            If currTime.Value.Hour <> summaryHour Then
                                backwardIndex = timeValues.IndexForTimestamp(currTime.Value)
                            End If
                        End If
                    ElseIf rawQACal.IsInterferenceTest Then
                        Dim currTime As Nullable(Of Date) = rawQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.InterferenceZero)
                        If currTime.HasValue Then
                            If currTime.Value.Hour <> summaryHour Then
                                backwardIndex = timeValues.IndexForTimestamp(currTime.Value)
                            End If
                        End If
                    End If
                End If
                ' The other hour is used only when its index lies in the series and its operating
                ' time is strictly less. In every other case the index is reset to the summary
                ' hour, so the component lookup below reads the hour whose time was kept. Example:
                ' summary hour 1.00, previous hour 0.25 gives 0.25 and reads the CID at the
                ' previous hour.
                If backwardIndex >= 0 AndAlso backwardIndex < timeValues.Count Then
                    Dim backwardOpTime As TermiteDecimal = timeValues.GetValue_Decimal(backwardIndex)
                    If backwardOpTime.GetValueOrDefault < uspTotalOpTime.GetValueOrDefault Then
                        uspTotalOpTime = backwardOpTime
                    Else
                        backwardIndex = timeValues.IndexForTimestamp(rawQACal.SummaryTime)
                    End If
                Else
                    backwardIndex = timeValues.IndexForTimestamp(rawQACal.SummaryTime)
                End If

                ' When the unit has component series, the record counts as associated only if its
                ' trimmed CID equals the trimmed, non-empty value of some series at the chosen
                ' hour. The first match ends the search.
                If pollutantDict.ContainsKey(rawQACal.USPID) Then
                    ' Check if the component/usp and time match list of pollutant parameters.

                    componentIsAssociated = False ' Change default to false to check components versus operating time.
                    For Each dpaCID As DPA(Of String) In pollutantDict.Item(rawQACal.USPID)
                        Dim uspComponentCode As String = dpaCID.GetValue(backwardIndex)
                        If Not String.IsNullOrEmpty(uspComponentCode) AndAlso rawQACal.CID.Trim = uspComponentCode.Trim Then
                            componentIsAssociated = True
                            Exit For
                        End If
                    Next
                End If

            Else
                ' A record whose unit has no operating series still goes through the comparisons
                ' below with the operating-time value it was created with.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0351", _
                                            "Unable to find operating time for {0} in hourly data.", rawQACal.USPID)
                status = False
            End If

            ' This flag is declared fresh for each record. Only the bypass helper sets it, and
            ' only when the record is offline and the monitor code agrees.
            Dim isTestOfflineButConsistentWithMC As Boolean = False
            If hasBypassStack Then
                ' The helper returns True on every path, so status is carried through unchanged.
                ' Its effects are the conflicts it adds and the ByRef flag.
                status = OnlineStatusCheck_MonitoredBypassStack(mp, qaUSP, rawQACal, rawHourlyData, conflicts, zeroEntry, upscaleEntry, isTestOfflineButConsistentWithMC) AndAlso status
            End If

            ' There are three bands. An operating time of exactly 0 with an online test gives the
            ' zero and upscale pair BCC-0352/0353. A time of 1 or more with an offline test gives
            ' BCC-0354/0355. Any time above 0 and below 1, such as 0.25, raises nothing in either
            ' direction.
            If uspTotalOpTime.GetValueOrDefault = 0 Then
                If Not rawQACal.IsTestOffline Then
                    ' This is an error in the data... 
                    conflicts.Add("BCC-0352", _
                            String.Format("Operating time ({0:0.00}) does not match zero injection online status.", uspTotalOpTime.GetValueOrDefault), _
                            CalConflictSeverity.Serious, _
                            rawQACal, zeroEntry, Nothing)
                    conflicts.Add("BCC-0353", _
                            String.Format("Operating time ({0:0.00}) does not match upscale injection online status.", uspTotalOpTime.GetValueOrDefault), _
                            CalConflictSeverity.Serious, _
                            rawQACal, upscaleEntry, Nothing)
                End If
            Else
                ' At 1 hour or more, an offline test is excused when its component was not the one
                ' reporting in that hour, or when the bypass helper found the offline flag
                ' consistent with the monitor code.
                If componentIsAssociated AndAlso uspTotalOpTime.GetValueOrDefault >= 1.0D AndAlso rawQACal.IsTestOffline AndAlso Not isTestOfflineButConsistentWithMC Then
                    ' This is an error in the data...
                    conflicts.Add("BCC-0354", _
                               String.Format("Operating time ({0:0.00}) does not match zero injection online status.", uspTotalOpTime.GetValueOrDefault), _
                               CalConflictSeverity.Serious, _
                               rawQACal, zeroEntry, Nothing)
                    conflicts.Add("BCC-0355", _
                               String.Format("Operating time ({0:0.00}) does not match upscale injection online status.", uspTotalOpTime.GetValueOrDefault), _
                               CalConflictSeverity.Serious, _
                               rawQACal, upscaleEntry, Nothing)
                End If
            End If

        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks if the analyzer codes indicate that the component is online or not.
    ''' </summary>
    Private Function OnlineStatusCheck_MonitoredBypassStack(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal ct As IDailyQAData, ByVal rawHourlyData As DPADictionary, ByVal conflicts As CalConflictList, ByVal zeroEntry As List(Of CalAffectedEntry), ByVal spanEntry As List(Of CalAffectedEntry), ByRef isTestOfflineButConsistentWithMC As Boolean) As Boolean

        ' Decides whether the record's component sits on the main or on the bypass NOX system at
        ' the summary time. It then reads that location's analyzer monitor code for the hour and
        ' compares its down or up state with the record's offline flag. Each mismatch adds a zero
        ' conflict and a span conflict together. Agreement on offline sets the ByRef flag so the
        ' caller drops its own operating-time conflict.
        Dim componentFoundInMain As Boolean = False
        Dim componentFoundInBypass As Boolean = False
        ' The flag is cleared first so every early return leaves it False.
        isTestOfflineButConsistentWithMC = False

        ' A missing unit or a blank CID ends the check with True and no conflicts.
        If usp Is Nothing Then
            ' Non existent usp handled by other conflict check.
            Return True
        End If
        If String.IsNullOrEmpty(ct.CID) Then
            ' Missing comp id handled by other conflict check.
            Return True
        End If

        ' 1. Does component exist in either main or bypass stack at the time of the calibration?
        ' If yes then attempt status check, if no then skip status check.

        Dim mainUSPMonSys As MonitoringSystemData = usp.FindPrimaryMonSystem_(SystemTypeCodeType.NOX, ct.SummaryTime)
        ' Membership is tested at the summary time, using the primary NOX system of each location.
        If Not mainUSPMonSys Is Nothing Then
            If mainUSPMonSys.HasComponent_(ct.CID, ct.SummaryTime) Then
                componentFoundInMain = True
            End If
        End If
        Dim bypassUSPMonSys As MonitoringSystemData = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, ct.SummaryTime)
        If Not bypassUSPMonSys Is Nothing Then
            If bypassUSPMonSys.HasComponent_(ct.CID, ct.SummaryTime) Then
                componentFoundInBypass = True
            End If
        End If

        ' Cases where components are in both main and bypass when either cannot happen.
        If componentFoundInMain Then
            ' A component found on both systems is treated like one found on neither, so no status
            ' check is made for it.
            If componentFoundInBypass Then
                componentFoundInMain = False
                componentFoundInBypass = False
            End If
        End If

        If componentFoundInMain Or componentFoundInBypass Then

            ' 2. Now find and check the correct analyzer code.

            Dim parameterCode As BreezeHourlyParameterEnum = BreezeHourlyParameterEnum.Unknown

            ' Determine the parameter code to check.
            Dim comp As ComponentData = usp.FindComponent_(ct.CID)
            ' Only NOX, CO2, and O2 with basis D or B have a monitor-code parameter. Any other
            ' type, or a CID the unit does not know, leaves Unknown and ends the check with no
            ' conflict.
            If Not comp Is Nothing Then
                Select Case comp.ComponentTypeCode
                    Case ComponentTypeCodeType.NOX
                        If componentFoundInBypass Then
                            parameterCode = BreezeHourlyParameterEnum.NOXB
                        Else
                            parameterCode = BreezeHourlyParameterEnum.NOXM
                        End If
                    Case ComponentTypeCodeType.CO2
                        If componentFoundInBypass Then
                            parameterCode = BreezeHourlyParameterEnum.CO2B
                        Else
                            parameterCode = BreezeHourlyParameterEnum.CO2M
                        End If
                    Case ComponentTypeCodeType.O2
                        Select Case comp.BasisCode
                            Case BasisCodeType.D, BasisCodeType.B
                                If componentFoundInBypass Then
                                    parameterCode = BreezeHourlyParameterEnum.O2B
                                Else
                                    parameterCode = BreezeHourlyParameterEnum.O2M
                                End If
                        End Select
                End Select
            End If

            If parameterCode <> BreezeHourlyParameterEnum.Unknown Then

                ' mc starts as missing but is only used once a numeric series has supplied a real
                ' code.
                Dim mc As MCFunctions.MCEnum = MCFunctions.MCEnum.missing
                ' The key follows the same name assembly as the hourly index in the caller. A
                ' missing or non-numeric item skips the comparison silently.
                Dim opKey As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, parameterCode, Nothing)
                If rawHourlyData.ContainsKey(opKey) AndAlso Not rawHourlyData.ItemOrNothing(opKey) Is Nothing Then
                    Dim analyzerCodeValueSet As IDPANumeric = TryCast(rawHourlyData(opKey), IDPANumeric)
                    If Not analyzerCodeValueSet Is Nothing Then
                        ' The monitor code is always read at SummaryTime, not at the other hour
                        ' the caller may have chosen from injection ends.
                        mc = analyzerCodeValueSet.GetMC(ct.SummaryTime)
                        Dim mcIsOffline As Boolean = MCFunctions.IsMonitorCodeDown(mc)

                        ' There are four outcomes. Code down with the test online adds the "online
                        ' but offline" pair. Code up with the test offline adds the "offline but
                        ' online" pair. Code down with the test offline sets the consistency flag.
                        ' Code up with the test online adds nothing. The codes and wording follow
                        ' componentFoundInBypass, and the numeric code is shown through CInt.
                        If mcIsOffline And Not ct.IsTestOffline Then
                            If componentFoundInBypass Then
                                conflicts.Add("BCC-0451", String.Format("Injection is online but bypass stack MC ({0}) is offline", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, zeroEntry, Nothing)
                                conflicts.Add("BCC-0452", String.Format("Injection is online but bypass stack MC ({0}) is offline", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, spanEntry, Nothing)
                            Else
                                conflicts.Add("BCC-0453", String.Format("Injection is online but main stack MC ({0}) is offline", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, zeroEntry, Nothing)
                                conflicts.Add("BCC-0454", String.Format("Injection is online but main stack MC ({0}) is offline", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, spanEntry, Nothing)
                            End If
                        ElseIf Not mcIsOffline And ct.IsTestOffline Then
                            If componentFoundInBypass Then
                                conflicts.Add("BCC-0455", String.Format("Injection is offline but bypass stack MC ({0}) is online", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, zeroEntry, Nothing)
                                conflicts.Add("BCC-0456", String.Format("Injection is offline but bypass stack MC ({0}) is online", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, spanEntry, Nothing)
                            Else
                                conflicts.Add("BCC-0457", String.Format("Injection is offline but main stack MC ({0}) is online", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, zeroEntry, Nothing)
                                conflicts.Add("BCC-0458", String.Format("Injection is offline but main stack MC ({0}) is online", CInt(mc).ToString), _
                                       CalConflictSeverity.Serious, _
                                       ct, spanEntry, Nothing)
                            End If
                        ElseIf ct.IsTestOffline Then
                            ' Reached only when the code is down and the test is offline. This is
                            ' the one case that lets the caller skip BCC-0354/0355.
                            isTestOfflineButConsistentWithMC = True
                        End If
                    End If
                End If
            End If

        End If

        ' Always True; callers read the outcome from the conflicts and the ByRef flag.
        Return True
    End Function

    ''' <summary>
    ''' Check if the component ID used in the calibration matches the monitor plan.
    ''' </summary>
    Public Function CIDCheck_Run(ByVal mp As MonitoringPlan, ByVal lks As IList(Of ILKAnalyzerUsagePeriod), ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Validates the zero and upscale injection component IDs against the plan. Per unit and
        ' CID, it caches the monitoring-system component periods, whether the component's type is
        ' one that is calibrated, and the like-kind periods with that original CID. It then
        ' reports at most one conflict per level in a fixed priority, plus a warning when the two
        ' levels name different IDs.
        Dim status As Boolean = True

        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0356", _
                                        "Unable to check calibration component IDs without a monitoring plan.")
            Return False
        End If
        If rawQAData Is Nothing Then
            Return status
        End If

        ' Initial message for this check.
        Dim zeroCIDEntry As New List(Of CalAffectedEntry)
        zeroCIDEntry.Add(CalAffectedEntry.ZeroCID)
        Dim upscaleCIDEntry As New List(Of CalAffectedEntry)
        upscaleCIDEntry.Add(CalAffectedEntry.UpscaleCID)
        ' Both entries together mark the zero-versus-upscale ID mismatch, which concerns the two
        ' levels at once.
        Dim conflictEntries As New List(Of CalAffectedEntry)
        conflictEntries.Add(CalAffectedEntry.ZeroCID)
        conflictEntries.Add(CalAffectedEntry.UpscaleCID)

        ' All three caches share the key USPID & ":" & CID and are always filled together, found
        ' unit or not. So a key present in one is present in all, and the lookups further down
        ' cannot miss.
        Dim monitorComponentListDict As New Dictionary(Of String, List(Of MonitoringSystemComponentData))
        Dim lkListDict As New Dictionary(Of String, List(Of ILKAnalyzerUsagePeriod))
        Dim lkListHasMainStackFTIRDict As New Dictionary(Of String, Boolean)

        ' qaHour, built below, is SummaryTime with the seconds dropped. All period comparisons in
        ' this loop are therefore made to the minute.
        For Each rawQACal As IDailyQAData In rawQAData

            ' Do not check summary time, instead look to any hour when calibration occured.
            Dim qaHour As New DateTime(rawQACal.SummaryTime.Year, _
                                      rawQACal.SummaryTime.Month, _
                                      rawQACal.SummaryTime.Day, _
                                      rawQACal.SummaryTime.Hour, _
                                      rawQACal.SummaryTime.Minute, _
                                      0)

            ' Error may be reporting even when there is nothing reported by user...
            ' Nothing reported does not mean a LK.
            ' If no cid and required then this status is triggered.
            Dim skipZero As Boolean = Not rawQACal.HasZeroInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
            ' A level is skipped when it has no injection record or an empty CID. A skipped level
            ' gets no plan lookup, and an existing record with an empty CID still gets the
            ' missing-ID warning further down.
            Dim skipUpscale As Boolean = Not rawQACal.HasUpscaleInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))

            ' Caching per key means each unit and CID pair is resolved once per call, and a
            ' missing unit is warned about once per key rather than once per record.
            If Not skipZero AndAlso Not monitorComponentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    ' GetComponentActiveDates may return an empty list when no monitoring system
                    ' names the CID. An empty list later yields the "not defined in the monitor
                    ' plan" conflict.
                    monitorComponentListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), GetComponentActiveDates(unit, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)))

                    ' hasMainStackFTIRAnalyzer becomes True only when the unit has a component
                    ' with this ID whose type is CO2, DP, FLOW, NOX, O2, PM or SO2. H2O or any
                    ' other type leaves it False and leads to the "not a component that is
                    ' calibrated" conflict.
                    Dim hasMainStackFTIRAnalyzer As Boolean = False
                    For Each cmpCode As ComponentData In unit.ComponentData
                        If cmpCode.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) Then
                            Select Case cmpCode.ComponentTypeCode
                                Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, ComponentTypeCodeType.NOX, _
                                     ComponentTypeCodeType.O2, ComponentTypeCodeType.PM, ComponentTypeCodeType.SO2
                                    hasMainStackFTIRAnalyzer = True
                                    Exit For
                                Case Else

                            End Select
                        End If
                    Next
                    lkListHasMainStackFTIRDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), hasMainStackFTIRAnalyzer)

                    ' Like-kind periods are matched by unit and OriginalCID, so they list when
                    ' this plan ID is reported under another LikeKindCID. With lks Nothing the
                    ' list is empty.
                    Dim LKListForZero As New List(Of ILKAnalyzerUsagePeriod)
                    If Not lks Is Nothing Then
                        For Each lk As ILKAnalyzerUsagePeriod In lks
                            If lk.UnitStackID = rawQACal.USPID _
                            AndAlso lk.OriginalCID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) Then
                                LKListForZero.Add(lk)
                            End If
                        Next
                    End If
                    lkListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), LKListForZero)
                Else
                    ' Empty placeholders keep the lookups below from throwing KeyNotFoundException
                    ' and stop the warning from repeating for this key. With them, the record ends
                    ' in the "not defined in the monitor plan" conflict.
                    monitorComponentListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), _
                                                 New List(Of MonitoringSystemComponentData))
                    lkListHasMainStackFTIRDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), _
                                                  False)
                    lkListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), _
                                                 New List(Of ILKAnalyzerUsagePeriod))

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0357",
                                                String.Format("Unable to find USP {0} in monitoring plan to check component ID for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If
            ' Same caching for the upscale CID. When it equals the zero CID the key already exists
            ' and this block is skipped, so both levels use one set of entries.
            If Not skipUpscale AndAlso Not monitorComponentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    monitorComponentListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), GetComponentActiveDates(unit, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)))

                    Dim hasMainStackFTIRAnalyzer As Boolean = False
                    For Each cmpCode As ComponentData In unit.ComponentData
                        If cmpCode.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) Then
                            Select Case cmpCode.ComponentTypeCode
                                Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, ComponentTypeCodeType.NOX, _
                                     ComponentTypeCodeType.O2, ComponentTypeCodeType.PM, ComponentTypeCodeType.SO2
                                    hasMainStackFTIRAnalyzer = True
                                    Exit For
                                Case Else

                            End Select
                        End If
                    Next
                    lkListHasMainStackFTIRDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), hasMainStackFTIRAnalyzer)

                    ' The list keeps the name LKListForZero here as well, but it is filled from
                    ' the upscale CID and stored under the upscale key.
                    Dim LKListForZero As New List(Of ILKAnalyzerUsagePeriod)
                    If Not lks Is Nothing Then
                        For Each lk As ILKAnalyzerUsagePeriod In lks
                            If lk.UnitStackID = rawQACal.USPID _
                            AndAlso lk.OriginalCID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) Then
                                LKListForZero.Add(lk)
                            End If
                        Next
                    End If
                    lkListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), LKListForZero)

                Else
                    monitorComponentListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), _
                                                 New List(Of MonitoringSystemComponentData))
                    lkListHasMainStackFTIRDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), _
                                                      False)

                    lkListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), _
                                                 New List(Of ILKAnalyzerUsagePeriod))
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0358",
                                        String.Format("Unable to find USP {0} in monitoring plan to check component ID for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If

            If rawQACal.HasZeroInjectionRecord Then
                ' A zero record with no CID gets only this warning; the plan checks below are not
                ' reached.
                If skipZero Then
                    conflicts.Add("BCC-0359", "Zero injection is missing component ID.", _
                                  CalConflictSeverity.Warning, rawQACal, zeroCIDEntry, Nothing)
                Else
                    ' componentFoundButNotActive becomes True as soon as any period exists for the
                    ' CID, meaning the CID is defined. componentFoundAndActive additionally needs
                    ' a period whose begin and end hours, both inclusive, contain qaHour.
                    Dim componentFoundButNotActive As Boolean = False
                    Dim componentFoundAndActive As Boolean = False

                    For Each cidActiveDates As MonitoringSystemComponentData In monitorComponentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                        componentFoundButNotActive = True
                        If qaHour >= cidActiveDates.BeginDateHour_() AndAlso qaHour <= cidActiveDates.EndDateHour_() Then
                            componentFoundAndActive = True
                            Exit For
                        End If
                    Next

                    ' componentExistsInLKTable takes the calibratable-type flag cached above, not
                    ' anything from the like-kind list.
                    Dim componentExistsInLKTable As Boolean = False
                    If lkListHasMainStackFTIRDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                        componentExistsInLKTable = lkListHasMainStackFTIRDict(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                    End If

                    ' The first like-kind period covering qaHour, bounds included, gives the ID
                    ' the injection will be reported as.
                    Dim LKIDForZero As String = Nothing
                    For Each lkForZero As ILKAnalyzerUsagePeriod In lkListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                        If lkForZero.FirstDateHour <= qaHour AndAlso qaHour <= lkForZero.LastDateHour Then
                            LKIDForZero = lkForZero.LikeKindCID
                            Exit For
                        End If
                    Next

                    ' Only IDs that begin with "LK" are tested, and each must appear as a
                    ' LikeKindCID in some period covering qaHour. When lks is Nothing the test is
                    ' not made and the flag stays False.
                    Dim lkCIDHasNoUsagePeriod As Boolean = False
                    If Not lks Is Nothing AndAlso rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero).StartsWith("LK") Then
                        lkCIDHasNoUsagePeriod = True
                        For Each lkPeriod As ILKAnalyzerUsagePeriod In lks
                            If lkPeriod.LikeKindCID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) _
                            AndAlso lkPeriod.FirstDateHour <= qaHour AndAlso qaHour <= lkPeriod.LastDateHour Then
                                lkCIDHasNoUsagePeriod = False
                                Exit For
                            End If
                        Next
                    End If

                    ' The ElseIf chain gives one conflict per level, in this order: undefined, not
                    ' calibratable, inactive, like-kind substitution (Info), like-kind ID without
                    ' a period (Warning). Example: an ID that is defined and calibratable but
                    ' whose periods all end before qaHour gets only BCC-0361, even if a like-kind
                    ' period also covers the hour.
                    If Not componentFoundButNotActive Then
                        conflicts.Add("BCC-0449", String.Format("Component {0} for zero injection is not defined in the monitor plan.",
                                                                rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                      CalConflictSeverity.Serious, rawQACal, zeroCIDEntry, Nothing)
                    ElseIf Not componentExistsInLKTable Then
                        conflicts.Add("BCC-0360", String.Format("Component {0} for zero injection is not a component that is calibrated.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                      CalConflictSeverity.Serious, rawQACal, zeroCIDEntry, Nothing)
                    ElseIf Not componentFoundAndActive Then
                        conflicts.Add("BCC-0361", String.Format("Component {0} for zero injection is not an active component ID.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                      CalConflictSeverity.Serious, rawQACal, zeroCIDEntry, Nothing)
                    ElseIf Not String.IsNullOrEmpty(LKIDForZero) Then
                        conflicts.Add("BCC-0362", String.Format("Component ID {0} for zero injection will be reported as {1}.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), LKIDForZero),
                                      CalConflictSeverity.Info, rawQACal, zeroCIDEntry, Nothing)
                    ElseIf lkCIDHasNoUsagePeriod Then
                        conflicts.Add("BCC-0363", String.Format("Like kind component {0} for zero injection does not match any defined LK usage time.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                      CalConflictSeverity.Warning, rawQACal, zeroCIDEntry, Nothing)
                    End If
                End If
            End If

            ' The upscale level repeats the zero logic with its own codes and entry list. A change
            ' to one level's rules needs the same change in the other.
            If rawQACal.HasUpscaleInjectionRecord Then
                If skipUpscale Then
                    conflicts.Add("BCC-0364", "Upscale injection is missing component ID.", _
                                  CalConflictSeverity.Warning, rawQACal, upscaleCIDEntry, Nothing)
                Else

                    Dim componentFoundButNotActive As Boolean = False
                    Dim componentFoundAndActive As Boolean = False

                    For Each cidActiveDates As MonitoringSystemComponentData In monitorComponentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                        componentFoundButNotActive = True
                        If qaHour >= cidActiveDates.BeginDateHour_() AndAlso qaHour <= cidActiveDates.EndDateHour_() Then
                            componentFoundAndActive = True
                            Exit For
                        End If
                    Next

                    Dim componentExistsInLKTable As Boolean = False
                    If lkListHasMainStackFTIRDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                        componentExistsInLKTable = lkListHasMainStackFTIRDict(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                    End If

                    Dim LKIDForUpscale As String = Nothing
                    For Each lkForUpscale As ILKAnalyzerUsagePeriod In lkListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                        If lkForUpscale.FirstDateHour <= qaHour AndAlso qaHour <= lkForUpscale.LastDateHour Then
                            LKIDForUpscale = lkForUpscale.LikeKindCID
                            Exit For
                        End If
                    Next

                    Dim lkCIDHasNoUsagePeriod As Boolean = False
                    If Not lks Is Nothing AndAlso rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale).StartsWith("LK") Then
                        lkCIDHasNoUsagePeriod = True
                        For Each lkPeriod As ILKAnalyzerUsagePeriod In lks
                            If lkPeriod.LikeKindCID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) _
                            AndAlso lkPeriod.FirstDateHour <= qaHour AndAlso qaHour <= lkPeriod.LastDateHour Then
                                lkCIDHasNoUsagePeriod = False
                                Exit For
                            End If
                        Next
                    End If

                    If Not componentFoundButNotActive Then
                        conflicts.Add("BCC-0450", String.Format("Component {0} for upscale injection is not defined in the monitor plan.",
                                                                rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                      CalConflictSeverity.Serious, rawQACal, upscaleCIDEntry, Nothing)
                    ElseIf Not componentExistsInLKTable Then
                        conflicts.Add("BCC-0365", String.Format("Component {0} for upscale injection is not a component that is calibrated.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                      CalConflictSeverity.Serious, rawQACal, upscaleCIDEntry, Nothing)
                    ElseIf Not componentFoundAndActive Then
                        conflicts.Add("BCC-0366", String.Format("Component {0} for upscale injection is not an active component ID.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                      CalConflictSeverity.Serious, rawQACal, upscaleCIDEntry, Nothing)
                    ElseIf Not String.IsNullOrEmpty(LKIDForUpscale) Then
                        conflicts.Add("BCC-0367", String.Format("Component ID {0} for upscale injection will be reported as {1}.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), LKIDForUpscale),
                                      CalConflictSeverity.Info, rawQACal, upscaleCIDEntry, Nothing)
                    ElseIf lkCIDHasNoUsagePeriod Then
                        conflicts.Add("BCC-0368", String.Format("Like kind component {0} for upscale injection does not match any defined LK usage time.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                      CalConflictSeverity.Warning, rawQACal, upscaleCIDEntry, Nothing)
                    End If
                End If
            End If

            ' The IDs are compared whenever both records exist, even if one ID is empty. So a
            ' blank zero ID against a filled upscale ID also gives this warning, next to the
            ' missing-ID warning.
            If rawQACal.HasZeroInjectionRecord AndAlso rawQACal.HasUpscaleInjectionRecord _
            AndAlso rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) <> rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) Then
                conflicts.Add("BCC-0369", "Zero and Upscale component IDs do not match", _
                                  CalConflictSeverity.Warning, rawQACal, conflictEntries, Nothing)
            End If

        Next

        ' Status is False only when some unit named by a record was not found in the plan.
        Return status
    End Function

    ''' <summary>
    ''' Gets the monitoring system component records for the component specified.
    ''' </summary>
    Private Function GetComponentActiveDates(ByVal usp As IUnitStackPipe, ByVal cid As String) As List(Of MonitoringSystemComponentData)

        ' Collects every monitoring-system component record with this CID across all of the unit's
        ' systems, without filtering by date; callers test the periods against the QA hour. The
        ' same ID can appear in several systems or periods, and all of them are returned.
        Dim results As New List(Of MonitoringSystemComponentData)
        For Each mon As MonitoringSystemData In usp.MonitoringSystemData()
            For Each comp As MonitoringSystemComponentData In mon.MonitoringSystemComponentData
                If comp.CID_() = cid Then
                    results.Add(comp)
                End If
            Next
        Next

        Return results
    End Function

    ''' <summary>
    ''' Check if the span reported in the QA data matches the monitor plan.
    ''' </summary>
    Public Function InstrumentSpanCheck_Run(ByVal mp As MonitoringPlan, ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Compares the record's InstrumentSpan with the plan span values active at qaHour for the
        ' component type behind each injection's CID. Interference tests are skipped. Mismatches
        ' are Info conflicts, and a missing plan span only raises a message without lowering
        ' status.
        Dim status As Boolean = True

        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0370", _
                                        "Unable to check calibration spans without a monitoring plan.")
            Return False
        End If
        If rawQAData Is Nothing Then
            Return status
        End If

        ' Initial message for this check.
        Dim zeroSpanEntry As New List(Of CalAffectedEntry)
        zeroSpanEntry.Add(CalAffectedEntry.ZeroSpan)
        Dim upscaleSpanEntry As New List(Of CalAffectedEntry)
        upscaleSpanEntry.Add(CalAffectedEntry.UpscaleSpan)

        ' Maps USPID:CID to the unit's span records for the CID's component type. Units that are
        ' not found get an empty list, so later reads cannot miss.
        Dim componentSpanListDict As New Dictionary(Of String, List(Of MonitoringSpanData))

        For Each rawQACal As IDailyQAData In rawQAData

            If rawQACal.IsInterferenceTest Then
                Continue For ' Do not compare spans for an interference check.
            End If

            ' Do not check summary time, instead look to any hour when calibration occured.
            Dim qaHour As New DateTime(rawQACal.SummaryTime.Year, _
                                      rawQACal.SummaryTime.Month, _
                                      rawQACal.SummaryTime.Day, _
                                      rawQACal.SummaryTime.Hour, _
                                      rawQACal.SummaryTime.Minute, _
                                      0)

            ' Error may be reporting even when there is nothing reported by user...
            ' Nothing reported does not mean a LK.
            ' If no cid and required then this status is triggered.
            Dim skipZero As Boolean = Not rawQACal.HasZeroInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
            ' As in the component ID check, a level with no record or a blank CID gets no span
            ' lookup and no comparison.
            Dim skipUpscale As Boolean = Not rawQACal.HasUpscaleInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))

            If Not skipZero AndAlso Not componentSpanListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    componentSpanListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), _
                                              GetMonitoringSpanDates(unit, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)))
                Else
                    componentSpanListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero), _
                                                 New List(Of MonitoringSpanData))
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0371",
                                                String.Format("Unable to find USP {0} in monitoring plan to check span data for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If
            If Not skipUpscale AndAlso Not componentSpanListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    componentSpanListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), _
                                              GetMonitoringSpanDates(unit, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)))
                Else
                    componentSpanListDict.Add(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale), _
                                                 New List(Of MonitoringSpanData))
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0372",
                                                String.Format("Unable to find USP {0} in monitoring plan to check span data for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If

            ' Of the span records active at qaHour that have a value, spanInEffect keeps the first
            ' and validSpan the last of the rest. At most two candidates are therefore compared.
            ' Example: active spans 100, 200 and 300 in list order keep 100 and 300, so a reported
            ' 200 matches neither.
            Dim spanInEffect As MonitoringSpanData = Nothing
            Dim validSpan As MonitoringSpanData = Nothing
            If Not skipZero Then

                For Each spanActiveDates As MonitoringSpanData In componentSpanListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                    If qaHour >= spanActiveDates.BeginDateHour_() AndAlso qaHour <= spanActiveDates.EndDateHour_() Then
                        If spanActiveDates.SpanValue_.HasValue Then
                            If spanInEffect Is Nothing Then
                                spanInEffect = spanActiveDates
                            Else
                                validSpan = spanActiveDates
                            End If
                        End If
                    End If
                Next

                ' There are three cases. No active span only warns. One active span must match
                ' within 0.00001, otherwise BCC-0374. Two or more pass if either candidate
                ' matches, otherwise BCC-0375. Example: reported 200 against candidates 100 and
                ' 200 passes.
                If spanInEffect Is Nothing AndAlso validSpan Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0373",
                                                String.Format("Unable to find monitoring span data for component ID {0}.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                                "Time=" & rawQACal.SummaryTime.ToString)
                ElseIf validSpan Is Nothing Then
                    ' GetValueOrDefault turns a blank reported span into 0, so a blank
                    ' InstrumentSpan conflicts with any non-zero plan span.
                    If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - spanInEffect.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                        conflicts.Add("BCC-0374",
                                      String.Format("Instrument span of {0} for component '{1}' does not match instrument span of zero injection.",
                                                    spanInEffect.SpanValue_.GetValueOrDefault, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)),
                                      CalConflictSeverity.Info, rawQACal, zeroSpanEntry, Nothing)
                    End If
                Else
                    If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - spanInEffect.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                        If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - validSpan.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                            conflicts.Add("BCC-0375",
                                              String.Format("Instrument span of {0} for zero injection does not match any defined instrument span in monitoring plan.", rawQACal.InstrumentSpan.GetValueOrDefault),
                                              CalConflictSeverity.Info, rawQACal, zeroSpanEntry, Nothing)
                        End If
                    End If
                End If

            End If

            If Not skipUpscale Then
                ' When the upscale CID equals the zero CID that was just examined, the zero
                ' candidates are reused rather than searched again. Both levels are then judged
                ' against the same spans and each gets its own conflict. Otherwise the candidates
                ' are cleared and rebuilt from the upscale key.
                If skipZero OrElse rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) <> rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) Then
                    spanInEffect = Nothing
                    validSpan = Nothing

                    For Each spanActiveDates As MonitoringSpanData In componentSpanListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                        If qaHour >= spanActiveDates.BeginDateHour_() AndAlso qaHour <= spanActiveDates.EndDateHour_() Then
                            If spanActiveDates.SpanValue_.HasValue Then
                                If spanInEffect Is Nothing Then
                                    spanInEffect = spanActiveDates
                                Else
                                    validSpan = spanActiveDates
                                End If
                            End If
                        End If
                    Next
                End If

                If spanInEffect Is Nothing AndAlso validSpan Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0376",
                                                String.Format("Unable to find monitoring span data for component ID {0}.", rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                                "Time=" & rawQACal.SummaryTime.ToString)
                ElseIf validSpan Is Nothing Then
                    If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - spanInEffect.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                        conflicts.Add("BCC-0377",
                                      String.Format("Instrument span of {0} for component '{1}' does not match instrument span of upscale injection.",
                                                    spanInEffect.SpanValue_.GetValueOrDefault, rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)),
                                      CalConflictSeverity.Info, rawQACal, upscaleSpanEntry, Nothing)
                    End If
                Else
                    If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - spanInEffect.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                        If Math.Abs(rawQACal.InstrumentSpan.GetValueOrDefault - validSpan.SpanValue_.GetValueOrDefault) >= 0.00001 Then
                            conflicts.Add("BCC-0378",
                                              String.Format("Instrument span of {0} for upscale injection does not match any defined instrument span in monitoring plan.", rawQACal.InstrumentSpan.GetValueOrDefault),
                                              CalConflictSeverity.Info, rawQACal, upscaleSpanEntry, Nothing)
                        End If
                    End If
                End If
            End If

        Next

        Return status
    End Function

    ''' <summary>
    ''' Gets the span data which applies to the component specified.
    ''' </summary>
    Friend Function GetMonitoringSpanDates(ByVal usp As IUnitStackPipe, ByVal cid As String) As List(Of MonitoringSpanData)

        ' Finds the first plan component with this ID and maps its type to a span type (DP and
        ' FLOW both map to FLOW). It returns every span record of that type for the unit, across
        ' all dates. H2O, other types or an unknown ID give an empty list. Spans are chosen by
        ' type, so two components of one type get the same records.
        Dim results As New List(Of MonitoringSpanData)

        Dim currComponent As ComponentData = Nothing

        For Each currComp As ComponentData In usp.ComponentData()
            If currComp.ComponentID = cid Then
                currComponent = currComp
                Exit For
            End If
        Next

        If Not currComponent Is Nothing Then

            ' Only span based on component type (if can be calibrated).
            Dim componentCodeForSpan As Nullable(Of SpanComponentTypeCodeType) = Nothing
            Select Case currComponent.ComponentTypeCode
                Case ComponentTypeCodeType.O2
                    componentCodeForSpan = SpanComponentTypeCodeType.O2
                Case ComponentTypeCodeType.NOX
                    componentCodeForSpan = SpanComponentTypeCodeType.NOX
                Case ComponentTypeCodeType.SO2
                    componentCodeForSpan = SpanComponentTypeCodeType.SO2
                Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW
                    componentCodeForSpan = SpanComponentTypeCodeType.FLOW
                Case ComponentTypeCodeType.CO2
                    componentCodeForSpan = SpanComponentTypeCodeType.CO2
                Case ComponentTypeCodeType.PM
                    componentCodeForSpan = SpanComponentTypeCodeType.PM
            End Select

            ' A Nothing span type, from an unmapped component type, returns the empty list without
            ' scanning the spans.
            If componentCodeForSpan.HasValue Then
                ' Return span records for component type.
                For Each spanData As MonitoringSpanData In usp.MonitoringSpanData()
                    If componentCodeForSpan.GetValueOrDefault = spanData.ComponentTypeCode Then
                        results.Add(spanData)
                    End If
                Next
            End If

        End If

        Return results
    End Function


    ''' <summary>
    ''' Check if the reference gas level entered is within 0 to 20% of span.
    ''' </summary>
    Public Function ReferenceGasCheck_Run(ByVal mp As MonitoringPlan, ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Checks each calibration's reference gas values against the reported InstrumentSpan. Zero
        ' must lie within 0-20% of span, and upscale within a band that depends on the component
        ' type found in the plan. A blank reference value is always a conflict. A blank span, or a
        ' CID not found in the unit, skips the range test silently.
        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0379", _
                                        "Unable to check reference gas levels without a monitoring plan.")
            Return False
        End If

        Dim status As Boolean = True

        If rawQAData Is Nothing Then
            Return status
        End If

        ' Initial message for this check.
        Dim zeroRefEntry As New List(Of CalAffectedEntry)
        zeroRefEntry.Add(CalAffectedEntry.ZeroReference)
        Dim upscaleRefEntry As New List(Of CalAffectedEntry)
        upscaleRefEntry.Add(CalAffectedEntry.UpscaleReference)

        If rawQAData Is Nothing Then
            Return status
        End If

        ' Maps USPID:CID to the component type. Entries exist only for IDs actually found in the
        ' unit. So an unknown ID is looked up again on every record that uses it, and a missing
        ' unit is warned about on each such record.
        Dim componentListDict As New Dictionary(Of String, ComponentTypeCodeType)

        For Each rawQACal As IDailyQAData In rawQAData

            If rawQACal.IsInterferenceTest Then
                ' Do not check reference values for interference test.
                Continue For
            End If

            Dim skipZero As Boolean = Not rawQACal.HasZeroInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
            Dim skipUpscale As Boolean = Not rawQACal.HasUpscaleInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
            Dim componentType As Nullable(Of ComponentTypeCodeType)
            Dim referenceValue As Decimal
            Dim span As Decimal

            If Not skipZero AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    ' The first component with a matching ID wins through Exit For, and only its
                    ' type is cached.
                    For Each comp As ComponentData In unit.ComponentData
                        If comp.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & comp.ComponentID) Then
                            componentListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, comp.ComponentTypeCode)
                            Exit For
                        End If
                    Next
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0380",
                                                String.Format("Unable to find USP {0} in monitoring plan to check gas level for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If
            If Not skipUpscale AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    For Each comp As ComponentData In unit.ComponentData
                        If comp.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & comp.ComponentID) Then
                            componentListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, comp.ComponentTypeCode)
                            Exit For
                        End If
                    Next
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0381",
                                                String.Format("Unable to find USP {0} in monitoring plan to check gas level for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If

            ' Values are reset before each level so nothing from the zero injection can reach the
            ' upscale test.
            componentType = Nothing
            referenceValue = 0
            span = 0

            If Not skipZero Then

                If componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                    componentType = componentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                End If

                ' A blank reference adds BCC-0382 and clears componentType, so no range conflict
                ' follows. A blank InstrumentSpan also clears it but adds nothing here.
                If rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                    referenceValue = rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
                Else
                    componentType = Nothing
                    conflicts.Add("BCC-0382", "Reference values cannot be blank.", _
                                  CalConflictSeverity.Serious, rawQACal, zeroRefEntry, Nothing)
                End If
                If rawQACal.InstrumentSpan.HasValue Then
                    span = rawQACal.InstrumentSpan.GetValueOrDefault
                Else
                    componentType = Nothing
                End If
                If componentType.HasValue Then
                    ' The zero range applies to every component type, with both bounds inclusive.
                    ' Example: with span 50, values from 0 to 10 pass, while 10.5 or -1 fail.
                    If referenceValue < 0 OrElse referenceValue > 0.2D * span Then
                        conflicts.Add("BCC-0383",
                                      String.Format("Reference value is not in range of 0-20% of span {0}.", span),
                                      CalConflictSeverity.Serious, rawQACal, zeroRefEntry, Nothing)
                    End If

                End If

            End If

            ' The reset is repeated so the upscale test starts from no type, 0 reference and 0
            ' span.
            componentType = Nothing
            referenceValue = 0
            span = 0

            If Not skipUpscale Then

                If componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                    componentType = componentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                End If

                If rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    referenceValue = rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                Else
                    componentType = Nothing
                    conflicts.Add("BCC-0384", "Reference values cannot be blank.", _
                                  CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                End If
                If rawQACal.InstrumentSpan.HasValue Then
                    span = rawQACal.InstrumentSpan.GetValueOrDefault
                Else
                    componentType = Nothing
                End If
                If componentType.HasValue Then

                    ' Upscale bands by type. DP/FLOW must be 50-70% of span inclusive. CO2, NOX,
                    ' O2 and SO2 are tested in order: below 50%, above 100%, then strictly between
                    ' 60% and 80%; only the first failure is reported. PM must be 50-100%. Other
                    ' types are not tested. Example with span 100: 55 and 85 pass, 70 gives
                    ' BCC-0388, 45 gives BCC-0386, 101 gives BCC-0387, and 60 and 80 pass.
                    Select Case componentType.GetValueOrDefault
                        Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW
                            If referenceValue < 0.5D * span OrElse referenceValue > 0.7D * span Then
                                conflicts.Add("BCC-0385",
                                              String.Format("Reference value is not in range of 50-70% of span {0}.", span),
                                              CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                            End If
                        Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                            Dim referenceValueIsBelowMid As Boolean = (referenceValue < 0.5D * span)
                            Dim referenceValueIsAboveSpan As Boolean = (referenceValue > span)
                            Dim referenceValueDoesNotFallInMidOrHigh As Boolean = (referenceValue > 0.6D * span AndAlso referenceValue < 0.8D * span)

                            If referenceValueIsBelowMid Then
                                conflicts.Add("BCC-0386",
                                              String.Format("Reference value is below the allowed 50% of span {0}.", span),
                                              CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                            ElseIf referenceValueIsAboveSpan Then
                                conflicts.Add("BCC-0387",
                                              String.Format("Reference value is above the instrument span {0}.", span),
                                              CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                            ElseIf referenceValueDoesNotFallInMidOrHigh Then
                                conflicts.Add("BCC-0388",
                                              String.Format("Reference value is neither a mid nor high level EPA defined gas (50-60% or 80-100% of span {0}).", span),
                                              CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                            End If
                        Case ComponentTypeCodeType.PM
                            Dim referenceValueIsBelowMid As Boolean = (referenceValue < 0.5D * span)
                            Dim referenceValueIsAboveSpan As Boolean = (referenceValue > span)

                            ' BCC 3.0 changes
                            If referenceValueIsBelowMid OrElse referenceValueIsAboveSpan Then
                                conflicts.Add("BCC-0441",
                                            String.Format("Reference value is not in range of 50-100% of span {0}.", span),
                                            CalConflictSeverity.Serious, rawQACal, upscaleRefEntry, Nothing)
                            End If
                    End Select
                End If

            End If

        Next

        Return status
    End Function

    ''' <summary>
    ''' Flags a blank measured value for each non-interference injection level whose CID is filled
    ''' in. Unlike the other checks, the level is chosen by CID alone; HasZeroInjectionRecord and
    ''' HasUpscaleInjectionRecord are not consulted. It always returns True.
    ''' </summary>
    Public Function MeasuredResponseCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean
        If rawQAData Is Nothing Then
            Return True
        End If

        Dim zeroMeasuredEntry As New List(Of CalAffectedEntry)
        zeroMeasuredEntry.Add(CalAffectedEntry.ZeroMeasured)
        Dim upscaleMeasuredEntry As New List(Of CalAffectedEntry)
        upscaleMeasuredEntry.Add(CalAffectedEntry.UpscaleMeasured)

        For Each rawQACal As IDailyQAData In rawQAData

            If rawQACal.IsInterferenceTest Then
                Continue For ' Do not check measured value for an interference check.
            End If

            If Not String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                If Not rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                    conflicts.Add("BCC-0389", "Measured values cannot be blank.", _
                                  CalConflictSeverity.Serious, rawQACal, zeroMeasuredEntry, Nothing)
                End If
            End If
            If Not String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                If Not rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    conflicts.Add("BCC-0390", "Measured values cannot be blank.", _
                                  CalConflictSeverity.Serious, rawQACal, upscaleMeasuredEntry, Nothing)
                End If
            End If

        Next

        Return True
    End Function


    ''' <summary>
    ''' Checks if the gas level code is consistent with the reference gas value.
    ''' </summary>
    Public Function GasLevelCheck_Run(ByVal mp As MonitoringPlan, ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Checks that the upscale gas level code agrees with the reference value, taken as a share
        ' of InstrumentSpan, for the component type found in the plan. Mid needs 50-60%, High
        ' needs at least 70%, and PM must be coded High. Zero injections and interference tests
        ' are not examined.
        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0391", _
                                        "Unable to check calibration level codes without a monitoring plan.")
            Return False
        End If

        Dim status As Boolean = True

        If rawQAData Is Nothing Then
            Return status
        End If

        Dim upscaleGasCodeEntry As New List(Of CalAffectedEntry)
        upscaleGasCodeEntry.Add(CalAffectedEntry.UpscaleGasCode)

        ' QA data is not required to be false for missing values...
        If rawQAData Is Nothing Then
            Return status
        End If

        ' Same caching rule as the reference check: only IDs found in the unit are stored, so an
        ' unknown ID is looked up again on every record.
        Dim componentListDict As New Dictionary(Of String, ComponentTypeCodeType)

        For Each rawQACal As IDailyQAData In rawQAData

            If rawQACal.IsInterferenceTest Then
                Continue For ' Do not check gas level codes for an interference check.
            End If

            ' The upscale level is chosen by a non-empty CID only; HasUpscaleInjectionRecord is
            ' not consulted here.
            Dim skipUpscale As Boolean = String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
            Dim componentType As Nullable(Of ComponentTypeCodeType)
            Dim referenceValue As Decimal
            Dim span As Decimal

            If Not skipUpscale AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    For Each comp As ComponentData In unit.ComponentData
                        If comp.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & comp.ComponentID) Then
                            componentListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, comp.ComponentTypeCode)
                            Exit For
                        End If
                    Next
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0392",
                                                String.Format("Unable to find USP {0} in monitoring plan to check gas level for calibration test.", rawQACal.USPID))
                    status = False
                End If
            End If

            componentType = Nothing
            referenceValue = 0
            span = 0

            If Not skipUpscale Then

                If componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                    componentType = componentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                End If

                ' A blank reference value or span clears componentType, so the record is passed
                ' over without a gas-level conflict.
                If rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    referenceValue = rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                Else
                    componentType = Nothing
                End If
                If rawQACal.InstrumentSpan.HasValue Then
                    span = rawQACal.InstrumentSpan.GetValueOrDefault
                Else
                    componentType = Nothing
                End If
                If componentType.HasValue Then
                    Select Case componentType.GetValueOrDefault
                        Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                            ' Example with span 200: Mid accepts 100 to 120 inclusive, so a
                            ' Mid-coded 130 gives BCC-0394. High accepts 140 and above, so a
                            ' High-coded 130 gives BCC-0393. A value between 60% and 70% of span
                            ' fits neither code.
                            Select Case rawQACal.Injection_GasLevel(IDailyQAData.InjectionLevelEnum.Upscale)
                                Case IDailyQAData.GasLevelEnum.Mid
                                    If referenceValue < 0.5D * span OrElse referenceValue > (0.6D * span) Then
                                        conflicts.Add("BCC-0394",
                                                      String.Format("CeDAR gas level code of MID is inconsistent with the reference gas."),
                                                      CalConflictSeverity.Serious, rawQACal, upscaleGasCodeEntry, Nothing)
                                    End If
                                Case IDailyQAData.GasLevelEnum.High
                                    If referenceValue < 0.7D * span Then
                                        conflicts.Add("BCC-0393",
                                                      String.Format("CeDAR gas level code of HIGH is inconsistent with the reference gas."),
                                                      CalConflictSeverity.Serious, rawQACal, upscaleGasCodeEntry, Nothing)
                                    End If
                                ' Any level other than Mid or High is raised as a message and
                                ' lowers status rather than adding a conflict.
                                Case Else
                                    ' Error, this should not happen.
                                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0395",
                                                                       String.Format("Invalid upscale gas level {0} code found for calibration.",
                                                                                     rawQACal.Injection_GasLevel(IDailyQAData.InjectionLevelEnum.Upscale).ToString),
                                                                       "Time=" & rawQACal.SummaryTime.ToString)
                                    status = False
                            End Select

                        ' For PM only the code matters; reference value and span are not compared.
                        Case ComponentTypeCodeType.PM
                            '  BCC 3.0 changes
                            If rawQACal.Injection_GasLevel(IDailyQAData.InjectionLevelEnum.Upscale) <> IDailyQAData.GasLevelEnum.High Then
                                conflicts.Add("BCC-0442",
                                              String.Format("CeDAR gas level code of MID is inconsistent with PM monitoring reporting."),
                                              CalConflictSeverity.Serious, rawQACal, upscaleGasCodeEntry, Nothing)
                            End If
                    End Select
                End If

            End If

        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks that there is a calibration for every injection done (zero or upscale).
    ''' </summary>
    Public Function IncompleteCalibrationCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Reports, at Info level, each calibration test that lacks a zero or an upscale injection
        ' record. One record can receive both conflicts. Interference tests are ignored, and the
        ' result is always True.
        If rawQAData Is Nothing Then
            Return True
        End If

        Dim zeroFailEntry As New List(Of CalAffectedEntry)
        zeroFailEntry.Add(CalAffectedEntry.ZeroFail)
        Dim upscaleFailEntry As New List(Of CalAffectedEntry)
        upscaleFailEntry.Add(CalAffectedEntry.UpscaleFail)

        For Each qaTest As IDailyQAData In rawQAData

            If qaTest.IsCalibrationTest Then

                ' Check if both the zero or upscale injections were performed.
                If Not qaTest.HasZeroInjectionRecord Then
                    conflicts.Add("BCC-0396", String.Format("Calibration requires a zero injection."),
                                  CalConflictSeverity.Info, qaTest, zeroFailEntry, Nothing)
                End If
                If Not qaTest.HasUpscaleInjectionRecord Then
                    conflicts.Add("BCC-0397", String.Format("Calibration requires an upscale injection."),
                                  CalConflictSeverity.Info, qaTest, upscaleFailEntry, Nothing)
                End If

            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Checks that the calibration precision passes or fails.
    ''' </summary>
    Public Function FailedCalibrationCheck_Run(ByVal mp As MonitoringPlan, ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Decides pass or fail for each injection level from the absolute difference between
        ' measured and reference values. The limit depends on the component type cached from the
        ' plan and, for DP/FLOW, on the units of the span record in effect at SummaryTime. Each
        ' failed level gets one Info conflict. Interference tests are judged only by their own
        ' FailAbove and FailBelow flags.
        If mp Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0398", _
                                        "Unable to check calibration fail limits withou a monitoring plan.")
            Return False
        End If

        Dim status As Boolean = True

        If rawQAData Is Nothing Then
            Return status
        End If


        ' Initial message for this check.
        Dim zeroFailEntry As New List(Of CalAffectedEntry)
        zeroFailEntry.Add(CalAffectedEntry.ZeroFail)
        Dim upscaleFailEntry As New List(Of CalAffectedEntry)
        upscaleFailEntry.Add(CalAffectedEntry.UpscaleFail)
        Dim generalEntry As New List(Of CalAffectedEntry)
        generalEntry.Add(CalAffectedEntry.General)

        Dim componentListDict As New Dictionary(Of String, ComponentTypeCodeType)
        ' componentSpanListDict is filled only for DP and FLOW components, the only types whose
        ' limit depends on span units.
        Dim componentSpanListDict As New Dictionary(Of String, List(Of MonitoringSpanData))

        For Each rawQACal As IDailyQAData In rawQAData

            If rawQACal.IsInterferenceTest Then
                ' An interference test is reported once if either fail flag is set for its
                ' interference-zero level, then skipped.
                If rawQACal.Injection_FailAbove(IDailyQAData.InjectionLevelEnum.InterferenceZero) _
                OrElse rawQACal.Injection_FailBelow(IDailyQAData.InjectionLevelEnum.InterferenceZero) Then
                    conflicts.Add("BCC-0399", "Interference check failed.", CalConflictSeverity.Info, rawQACal, generalEntry, Nothing)
                End If
                Continue For
            End If

            Dim skipZero As Boolean = Not rawQACal.HasZeroInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
            Dim skipUpscale As Boolean = Not rawQACal.HasUpscaleInjectionRecord OrElse String.IsNullOrEmpty(rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))

            If Not skipZero AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    For Each comp As ComponentData In unit.ComponentData
                        If comp.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & comp.ComponentID) Then
                            componentListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, comp.ComponentTypeCode)
                            ' Span records are cached in the same step as the type, so a DP or
                            ' FLOW key in componentListDict always has its span list beside it.
                            If comp.ComponentTypeCode = ComponentTypeCodeType.DP OrElse comp.ComponentTypeCode = ComponentTypeCodeType.FLOW Then
                                componentSpanListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, GetMonitoringSpanDates(unit, comp.ComponentID))
                            End If
                            Exit For
                        End If
                    Next
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0400",
                                                String.Format("Unable to find USP {0} in monitoring plan to check calibration precisions", rawQACal.USPID))
                    status = False
                End If
            End If
            If Not skipUpscale AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' Note that monitorComponent list may be empty if no components were found.
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(rawQACal.USPID)
                If Not unit Is Nothing Then
                    For Each comp As ComponentData In unit.ComponentData
                        If comp.ComponentID = rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) AndAlso Not componentListDict.ContainsKey(rawQACal.USPID & ":" & comp.ComponentID) Then
                            componentListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, comp.ComponentTypeCode)
                            If comp.ComponentTypeCode = ComponentTypeCodeType.DP OrElse comp.ComponentTypeCode = ComponentTypeCodeType.FLOW Then
                                componentSpanListDict.Add(rawQACal.USPID & ":" & comp.ComponentID, GetMonitoringSpanDates(unit, comp.ComponentID))
                            End If
                            Exit For
                        End If
                    Next
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0401",
                                                String.Format("Unable to find USP {0} in monitoring plan to check calibration precisions", rawQACal.USPID))
                    status = False
                End If
            End If

            ' Both flags start False and are set only from a computed limit. Any missing input,
            ' whether type, value, span or span record, counts as a pass.
            Dim zeroFail As Boolean = False
            Dim upscaleFail As Boolean = False

            ' componentType stays Nothing unless the zero level is examined. It is cleared again
            ' when a value is blank, which sends the record past the Select below.
            Dim componentType As Nullable(Of ComponentTypeCodeType) = Nothing
            Dim measuredValue As Decimal = 0
            Dim referenceValue As Decimal = 0

            If Not skipZero Then

                If componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                    componentType = componentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                End If

                If rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                    measuredValue = rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
                Else
                    componentType = Nothing
                    ' This issue is handled by another conflict check.
                End If
                If rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                    referenceValue = rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
                Else
                    componentType = Nothing
                    ' This issue is handled by another conflict check.
                End If

            End If

            If componentType.HasValue Then

                Select Case componentType.GetValueOrDefault
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.O2
                        ' CO2/O2: the difference is rounded to one decimal, away from zero, and
                        ' must not exceed 1. Example: 5.0 against 6.04 gives 1.0 and passes;
                        ' against 6.05 it gives 1.1 and fails.
                        zeroFail = (Math.Round(Math.Abs(referenceValue - measuredValue), 1, MidpointRounding.AwayFromZero) > 1)

                    Case ComponentTypeCodeType.NOX, ComponentTypeCodeType.SO2
                        ' The NOX/SO2 limit comes from InstrumentSpan. Above 200 it is 5% of span,
                        ' computed in Single and converted to Decimal, so 500 gives 25. Above 50
                        ' up to 200 it is 10, and at 50 or less it is 5. A blank span gives no
                        ' limit and no failure.
                        Dim allowedDiff As Nullable(Of Decimal) = Nothing
                        If rawQACal.InstrumentSpan.HasValue Then
                            If rawQACal.InstrumentSpan.GetValueOrDefault > 200 Then
                                allowedDiff = CDec(0.05F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                            ElseIf rawQACal.InstrumentSpan.GetValueOrDefault > 50 Then
                                allowedDiff = 10D
                            Else
                                allowedDiff = 5D
                            End If
                        End If
                        If allowedDiff.HasValue Then
                            zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 1, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                        End If

                    Case ComponentTypeCodeType.PM
                        ' PM: the difference as a percentage of span, rounded to a whole number,
                        ' must not exceed 8. A zero or blank span skips the test. Example: span 50
                        ' with difference 4.2 gives 8.4, rounded to 8, and passes; 4.3 gives 8.6,
                        ' rounded to 9, and fails.
                        If (rawQACal.InstrumentSpan.HasValue AndAlso rawQACal.InstrumentSpan.GetValueOrDefault <> 0) Then
                            zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue) * 100 / rawQACal.InstrumentSpan.GetValueOrDefault, 0, MidpointRounding.AwayFromZero) > 8)
                        End If

                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW

                        ' Takes the first span record whose inclusive hour range holds
                        ' SummaryTime. With none, allowedDiff stays blank and the level passes.
                        Dim zeroSpan As MonitoringSpanData = Nothing
                        If componentSpanListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero)) Then
                            For Each spanRecord As MonitoringSpanData In componentSpanListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero))
                                If rawQACal.SummaryTime >= spanRecord.BeginDateHour_() AndAlso rawQACal.SummaryTime <= spanRecord.EndDateHour_() Then
                                    zeroSpan = spanRecord
                                    Exit For
                                End If
                            Next
                        End If
                        Dim allowedDiff As Nullable(Of Decimal) = Nothing
                        If Not zeroSpan Is Nothing Then
                            ' Limit and rounding depend on the span units. PPM uses the larger of
                            ' 0.002 and 6% of span, with the difference rounded to three decimals.
                            ' KPPM and PERCENT use 6% with the difference rounded to a whole
                            ' number. UGM3/UGNM3 use 6% at three decimals. MGM3/MGNM3 use 6% with
                            ' the difference rounded to the nearest thousand. Other units compare
                            ' the unrounded difference.
                            Select Case zeroSpan.SpanUnitsOfMeasureCode
                                Case SpanUnitsOfMeasureCodeType.PPM
                                    allowedDiff = 0.002D
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        ' The test against the 0.002 floor is made in Double, and
                                        ' the raised limit is then computed in Single. Example:
                                        ' span 0.02 gives 0.0012 and keeps 0.002, while span 1
                                        ' gives 0.06.
                                        If 0.06 * Convert.ToDouble(rawQACal.InstrumentSpan.GetValueOrDefault) > allowedDiff.GetValueOrDefault Then
                                            allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                        End If
                                    End If
                                    If allowedDiff.HasValue Then
                                        zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 3, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.KPPM, SpanUnitsOfMeasureCodeType.PERCENT
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 0, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.UGM3, SpanUnitsOfMeasureCodeType.UGNM3
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 3, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.MGM3, SpanUnitsOfMeasureCodeType.MGNM3
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        ' Example: a difference of 1499 divides to 1.499, rounds
                                        ' to 1 and scales back to 1000; 1500 becomes 2000 under
                                        ' away-from-zero rounding.
                                        zeroFail = (Math.Round(Math.Abs(measuredValue - referenceValue) / 1000, 0, MidpointRounding.AwayFromZero) * 1000 > allowedDiff.GetValueOrDefault)
                                    End If
                                Case Else
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        zeroFail = (Math.Abs(measuredValue - referenceValue) > allowedDiff.GetValueOrDefault)
                                    End If
                            End Select
                        End If

                End Select
            End If

            ' These are cleared so the zero level's type and values cannot decide the upscale
            ' result.
            componentType = Nothing
            measuredValue = 0
            referenceValue = 0

            If Not skipUpscale Then

                If componentListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                    componentType = componentListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                End If

                If rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    measuredValue = rawQACal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                Else
                    componentType = Nothing
                    ' This issue is handled by another conflict check.
                End If
                If rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    referenceValue = rawQACal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                Else
                    componentType = Nothing
                    ' This issue is handled by another conflict check.
                End If

            End If

            ' The upscale branch applies the same limits as the zero branch. A change to one limit
            ' must be made in both blocks to keep the levels consistent.
            If componentType.HasValue Then

                Select Case componentType.GetValueOrDefault
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.O2
                        upscaleFail = (Math.Round(Math.Abs(referenceValue - measuredValue), 1, MidpointRounding.AwayFromZero) > 1)

                    Case ComponentTypeCodeType.NOX, ComponentTypeCodeType.SO2
                        Dim allowedDiff As Nullable(Of Decimal) = Nothing
                        If rawQACal.InstrumentSpan.HasValue Then
                            If rawQACal.InstrumentSpan.GetValueOrDefault > 200 Then
                                allowedDiff = CDec(0.05F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                            ElseIf rawQACal.InstrumentSpan.GetValueOrDefault > 50 Then
                                allowedDiff = 10D
                            Else
                                allowedDiff = 5D
                            End If
                        End If
                        If allowedDiff.HasValue Then
                            upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 1, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                        End If

                    Case ComponentTypeCodeType.PM
                        If (rawQACal.InstrumentSpan.HasValue AndAlso rawQACal.InstrumentSpan.GetValueOrDefault <> 0) Then
                            upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue) * 100 / rawQACal.InstrumentSpan.GetValueOrDefault, 0, MidpointRounding.AwayFromZero) > 8)
                        End If

                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW

                        Dim upscaleSpan As MonitoringSpanData = Nothing
                        If componentSpanListDict.ContainsKey(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            For Each spanRecord As MonitoringSpanData In componentSpanListDict.Item(rawQACal.USPID & ":" & rawQACal.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale))
                                If rawQACal.SummaryTime >= spanRecord.BeginDateHour_() AndAlso rawQACal.SummaryTime <= spanRecord.EndDateHour_() Then
                                    upscaleSpan = spanRecord
                                    Exit For
                                End If
                            Next
                        End If
                        Dim allowedDiff As Nullable(Of Decimal) = Nothing
                        If Not upscaleSpan Is Nothing Then
                            Select Case upscaleSpan.SpanUnitsOfMeasureCode
                                Case SpanUnitsOfMeasureCodeType.PPM
                                    allowedDiff = 0.002D
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        If 0.06 * Convert.ToDouble(rawQACal.InstrumentSpan.GetValueOrDefault) > allowedDiff.GetValueOrDefault Then
                                            allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                        End If
                                    End If
                                    If allowedDiff.HasValue Then
                                        upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 3, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.KPPM, SpanUnitsOfMeasureCodeType.PERCENT
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 0, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.UGM3, SpanUnitsOfMeasureCodeType.UGNM3
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue), 3, MidpointRounding.AwayFromZero) > allowedDiff.GetValueOrDefault)
                                    End If
                                Case SpanUnitsOfMeasureCodeType.MGM3, SpanUnitsOfMeasureCodeType.MGNM3
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        upscaleFail = (Math.Round(Math.Abs(measuredValue - referenceValue) / 1000, 0, MidpointRounding.AwayFromZero) * 1000 > allowedDiff.GetValueOrDefault)
                                    End If
                                Case Else
                                    If rawQACal.InstrumentSpan.HasValue Then
                                        allowedDiff = CDec(0.06F * Convert.ToSingle(rawQACal.InstrumentSpan.GetValueOrDefault))
                                    End If
                                    If allowedDiff.HasValue Then
                                        upscaleFail = (Math.Abs(measuredValue - referenceValue) > allowedDiff.GetValueOrDefault)
                                    End If
                            End Select
                        End If

                End Select
            End If

            ' Conflicts are added after both levels are judged, zero before upscale.
            If zeroFail Then
                conflicts.Add("BCC-0402", "Calibration check failed zero injection.", CalConflictSeverity.Info, rawQACal, zeroFailEntry, Nothing)
            End If
            If upscaleFail Then
                conflicts.Add("BCC-0403", "Calibration check failed upscale injection.", CalConflictSeverity.Info, rawQACal, upscaleFailEntry, Nothing)
            End If

        Next
        Return status
    End Function

    ''' <summary>
    ''' Check for when the injection start time does not match within 60 minutes  of the record hour..
    ''' </summary>
    ''' <remarks>
    ''' This does not use injection start/end (cal codes).
    ''' Start end can be assumed to exist and be the same hour as record/cal hour versus what user reported in the stack test.
    ''' </remarks>
    Public Function InjectionTimesCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Runs two per-record timing checks: each injection end must lie within 60 minutes of
        ' SummaryTime, and the zero and upscale ends must not be equal. It then groups calibration
        ' tests by unit, component and analyzer scale, sorts each group by upscale end time, and
        ' reports neighbouring tests whose injection windows overlap. The result is always True.
        If rawQAData Is Nothing Then
            ' Nothing to check.
            Return True
        End If

        Dim zeroTimeEntry As New List(Of CalAffectedEntry)
        zeroTimeEntry.Add(CalAffectedEntry.ZeroInjTime)
        Dim upscaleTimeEntry As New List(Of CalAffectedEntry)
        upscaleTimeEntry.Add(CalAffectedEntry.UpscaleInjTime)
        Dim bothInjTimesEntries As New List(Of CalAffectedEntry)
        bothInjTimesEntries.Add(CalAffectedEntry.ZeroInjTime)
        bothInjTimesEntries.Add(CalAffectedEntry.UpscaleInjTime)

        Dim resultKey As String = ""
        ' Maps "USPID:CID:scale" to that group's calibration tests, in input order until sorted
        ' below.
        Dim resultDict As New Dictionary(Of String, List(Of IDailyQAData))

        For Each dailyQACal In rawQAData

            Dim zeroInjTime As Nullable(Of Date)
            Dim zeroTimeDiff As TimeSpan

            Dim upscaleInjTime As Nullable(Of Date)
            Dim upscaleTimeDiff As TimeSpan

            Dim dailyQaTimeStamp As Date = dailyQACal.SummaryTime

            ' Check if the zero injection time does not match the summary time
            ' within 60 minutes.

            If dailyQACal.HasZeroInjectionRecord Then
                zeroInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero)
                If zeroInjTime.HasValue Then
                    zeroInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero)
                    ' The difference counts in either direction, and exactly 60 minutes passes.
                    ' Example: summary at 10:00 with a zero end at 08:59 is 61 minutes apart and
                    ' is flagged.
                    zeroTimeDiff = dailyQaTimeStamp.Subtract(zeroInjTime.Value)
                    If Math.Abs(zeroTimeDiff.TotalMinutes) > 60 Then
                        conflicts.Add("BCC-0404", _
                                      "Zero injection time is inconsistent with calibration time.", _
                                      CalConflictSeverity.Warning, _
                                      dailyQACal, zeroTimeEntry, Nothing)
                    End If
                End If
            End If

            ' Check if the upscale injection time does not match the summary time
            ' within 60 minutes.

            If dailyQACal.HasUpscaleInjectionRecord Then
                upscaleInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale)
                If upscaleInjTime.HasValue Then
                    upscaleInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale)
                    upscaleTimeDiff = dailyQaTimeStamp.Subtract(upscaleInjTime.Value)
                    If Math.Abs(upscaleTimeDiff.TotalMinutes) > 60 Then
                        conflicts.Add("BCC-0405", _
                                      "Upscale injection time is inconsistent with calibration time.", _
                                      CalConflictSeverity.Warning, _
                                      dailyQACal, upscaleTimeEntry, Nothing)
                    End If
                End If
            End If

            ' Check end time of injections are not equal.

            If dailyQACal.HasZeroInjectionRecord Then
                zeroInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero)
                If zeroInjTime.HasValue AndAlso dailyQACal.HasUpscaleInjectionRecord Then
                    upscaleInjTime = dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale)
                    If upscaleInjTime.HasValue Then
                        Dim diffTime As TimeSpan = (dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault _
                            - dailyQACal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault)
                        ' Only identical stamps count, because TotalMinutes is fractional. Ends
                        ' even one second apart do not conflict.
                        If diffTime.TotalMinutes = 0 Then
                            conflicts.Add("BCC-0406", _
                                          "Injection times for a calibration cannot be equal.", _
                                          CalConflictSeverity.Serious, _
                                          dailyQACal, bothInjTimesEntries, Nothing)
                        End If

                    End If
                End If
            End If

            ' Only calibration tests with a component ID are grouped. Interference tests and blank
            ' IDs take no part in the overlap check.
            If dailyQACal.IsCalibrationTest AndAlso Not String.IsNullOrEmpty(dailyQACal.CID) Then

                ' Create a key to identify which calibration (not interference) records to sort together.
                resultKey = String.Format("{0}:{1}:{2}", _
                                          dailyQACal.USPID, _
                                          dailyQACal.CID, _
                                          dailyQACal.AnalyzerScale.ToString)

                If Not resultDict.ContainsKey(resultKey) Then
                    resultDict.Add(resultKey, New List(Of IDailyQAData))
                End If
                resultDict(resultKey).Add(dailyQACal)
            End If

        Next

        ' Sort the grouped calibrations by upscale end time.
        Dim comparer As New IQADailyUpscaleTimeComparison
        ' Each group's list is sorted in place with the upscale-time comparer, which brings
        ' overlapping tests next to each other.
        For Each testList As List(Of IDailyQAData) In resultDict.Values
            ' Sort items by date.
            testList.Sort(comparer)

            ' Perform conflict check on sorted data.
            ' Note: this is just a simple check in list sequence, the collection must be sorted ahead of time
            '       to find all conflicts.
            Dim currentTest As IDailyQAData = Nothing
            Dim nextTest As IDailyQAData = Nothing

            ' The loop stops at Count - 2 so each index has a next element; a group of one runs no
            ' iteration.
            For index As Integer = 0 To testList.Count - 2
                currentTest = testList(index)
                nextTest = testList(index + 1)

                If Not currentTest Is Nothing AndAlso Not nextTest Is Nothing Then
                    ' From zero start to upscale end time must not span the next calibration upscale injection end time.
                    If currentTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue _
                    AndAlso currentTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).HasValue _
                    AndAlso nextTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue _
                    AndAlso nextTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then

                        ' All four values are injection end stamps. A test's window runs from its
                        ' zero end to its upscale end.
                        Dim zeroStart As Date = currentTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).Value
                        Dim upscaleEnd As Date = currentTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).Value
                        Dim nextZeroStart As Date = nextTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).Value
                        Dim nextUpscaleEnd As Date = nextTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).Value

                        Dim conflictEntries As List(Of CalAffectedEntry) = Nothing

                        ' When the next test's zero end is not after its upscale end, its window
                        ' is [nextZeroStart, nextUpscaleEnd]; otherwise the reversed range is
                        ' used. The current test conflicts if its upscale or zero end falls
                        ' inside, bounds included. The zero test runs second, so it decides the
                        ' entry when both ends fall inside. Example: a next window of 10:05-10:20
                        ' with a current upscale end of 10:10 marks upscale.
                        If nextZeroStart <= nextUpscaleEnd Then
                            If upscaleEnd >= nextZeroStart AndAlso upscaleEnd <= nextUpscaleEnd Then
                                conflictEntries = upscaleTimeEntry
                            End If
                            If zeroStart >= nextZeroStart AndAlso zeroStart <= nextUpscaleEnd Then
                                conflictEntries = zeroTimeEntry
                            End If
                        Else
                            If upscaleEnd <= nextZeroStart AndAlso upscaleEnd >= nextUpscaleEnd Then
                                conflictEntries = upscaleTimeEntry
                            End If
                            If zeroStart <= nextZeroStart AndAlso zeroStart >= nextUpscaleEnd Then
                                conflictEntries = zeroTimeEntry
                            End If
                        End If

                        ' The current test gets the entry for whichever of its ends fell inside,
                        ' and the next test gets both entries. Each message names the other test's
                        ' summary time. Only neighbouring pairs are compared.
                        If Not conflictEntries Is Nothing Then
                            conflicts.Add("BCC-0407", _
                                          String.Format("The calibration for this component/range was conducted at the same time as another test ({0}).", nextTest.SummaryTime), _
                                          CalConflictSeverity.Warning, _
                                          currentTest, conflictEntries, Nothing)
                            conflicts.Add("BCC-0408", _
                                          String.Format("The calibration for this component/range was conducted at the same time as another test ({0}).", currentTest.SummaryTime), _
                                          CalConflictSeverity.Warning, _
                                          nextTest, bothInjTimesEntries, Nothing)
                        End If
                    End If

                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Compares IQADailyCal value classes to identify them in a sequence by upscale end times.
    ''' </summary>
    Private Class IQADailyUpscaleTimeComparison
        Implements IComparer(Of IDailyQAData)

        ''' <summary>
        ''' Orders tests by upscale end stamp when both have one. Otherwise Nothing sorts before any
        ''' test, a test without an upscale record before one with it, and a test lacking the end
        ''' stamp before one that has it. Tests alike in these respects compare equal. Example:
        ''' [10:10, no upscale record, Nothing] sorts as [Nothing, no upscale record, 10:10].
        ''' </summary>
        Public Function Compare(ByVal x As IDailyQAData, ByVal y As IDailyQAData) As Integer Implements System.Collections.Generic.IComparer(Of IDailyQAData).Compare
            ' One value is less than, equal to, or greater than the other value.
            If Not x Is Nothing _
            AndAlso Not y Is Nothing _
            AndAlso x.HasUpscaleInjectionRecord _
            AndAlso y.HasUpscaleInjectionRecord Then
                If x.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue _
                AndAlso y.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                    Return x.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).Value.CompareTo(y.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).Value)
                End If
            End If
            If x Is Nothing Then
                If y Is Nothing Then
                    ' If x is Nothing and y is Nothing, they're
                    ' equal. 
                    Return 0
                Else
                    ' If x is Nothing and y is not Nothing, y
                    ' is greater. 
                    Return -1
                End If
            Else
                ' If x is not Nothing and y is Nothing, x is greater.
                If y Is Nothing Then
                    Return 1
                Else
                    ' If neither x nor y is Nothing, compare them.
                    ' If neither x nor y has upscale injection time then just sort by summary time.
                    If Not x.HasUpscaleInjectionRecord Then
                        If Not y.HasUpscaleInjectionRecord Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If Not y.HasUpscaleInjectionRecord Then
                            Return 1
                        Else
                            If Not x.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                                If Not y.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                                    Return 0
                                Else
                                    Return -1
                                End If
                            Else
                                If Not y.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                                    Return 1
                                End If
                            End If
                            Return x.SummaryTime.CompareTo(y.SummaryTime)
                        End If
                    End If
                End If
            End If
        End Function

    End Class

    ''' <summary>
    ''' Checks if the cylinder number is reported.
    ''' </summary>
    ''' <remarks>
    ''' Required for all cylinder gases.  REQUIRED
    ''' Optional for all other components. RECOMMEND because inject times is no longer determiner.
    ''' </remarks>
    Public Function CylinderIDCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Looks only at the upscale cylinder ID and uses the record's own ComponentType; records
        ' without a type are skipped. Status is never lowered, so the function returns True.
        Dim status As Boolean = True
        Dim upscaleCylIDEntry As New List(Of CalAffectedEntry)
        upscaleCylIDEntry.Add(CalAffectedEntry.UpscaleCylID)

        If rawQAData Is Nothing Then
            Return status
        End If

        For Each qaCal As IDailyQAData In rawQAData
            If qaCal.ComponentType.HasValue Then
                Select Case qaCal.ComponentType.GetValueOrDefault
                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, _
                         ComponentTypeCodeType.H2O, ComponentTypeCodeType.PM
                        ' For DP, FLOW, H2O and PM, a filled cylinder ID is the unexpected case
                        ' and gets a warning.
                        If Not String.IsNullOrEmpty(qaCal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            ' Generate warning that the input is unexpected.
                            conflicts.Add("BCC-0409", _
                                          String.Format("Cylinder ID is not reported for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                          CalConflictSeverity.Warning, qaCal, upscaleCylIDEntry, Nothing)
                        End If
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, _
                         ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                        Dim cylIDExpected As Boolean = True
                        ' For gas components a blank ID is Serious unless the gas code is HG. A
                        ' filled ID longer than 25 characters is only a warning. Example: a blank
                        ' ID with gas code "hg" passes; with "SO2" or no code it gives BCC-0426.
                        If String.IsNullOrEmpty(qaCal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            If Not String.IsNullOrEmpty(qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                                ' The gas code is upper-cased before it is compared with HG.
                                If qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale).ToUpper = "HG" Then
                                    ' Blank Cyl ID is accepted.
                                    cylIDExpected = False
                                End If
                            End If
                            If cylIDExpected Then
                                conflicts.Add("BCC-0426", _
                                                String.Format("Cylinder ID is required for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                                CalConflictSeverity.Serious, qaCal, upscaleCylIDEntry, Nothing)
                            End If
                        ElseIf qaCal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale).Length > 25 Then
                            conflicts.Add("BCC-0410", _
                                          String.Format("Cylinder ID '{0}' exceeds 25 characters.", qaCal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale)), _
                                          CalConflictSeverity.Warning, qaCal, upscaleCylIDEntry, Nothing)
                        End If
                End Select
            End If
        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks if the cylinder vendor is reported.
    ''' </summary>
    ''' <remarks>
    ''' Required for all cylinder gases. REQUIRED
    ''' But blank allowed for only Hg when HgCyl=Y; Optional for all other components. RECOMMEND because inject times is no longer determiner.
    ''' </remarks>
    Public Function CylinderVendorCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Uses the same component split as the ID check, for the upscale cylinder vendor. A vendor
        ' on DP, FLOW, H2O or PM gets a warning. For gas components, the gas type code decides
        ' whether the vendor must be blank, or must be present and at most 8 characters.
        Dim status As Boolean = True

        Dim upscaleCylVendorEntry As New List(Of CalAffectedEntry)
        upscaleCylVendorEntry.Add(CalAffectedEntry.UpscaleCylVendor)

        If rawQAData Is Nothing Then
            Return status
        End If

        For Each qaCal As IDailyQAData In rawQAData
            If qaCal.ComponentType.HasValue Then
                Select Case qaCal.ComponentType.GetValueOrDefault
                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, _
                         ComponentTypeCodeType.H2O, ComponentTypeCodeType.PM
                        If Not String.IsNullOrEmpty(qaCal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            ' Generate warning that the input is unexpected.
                            conflicts.Add("BCC-0411", _
                                          String.Format("Cylinder vendor is not reported for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                          CalConflictSeverity.Warning, qaCal, upscaleCylVendorEntry, Nothing)
                        End If
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, _
                         ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                        Dim cylVendorExpected As Boolean = True
                        ' gasType is compared as given, without upper-casing, against HG, N1, N2,
                        ' O1, O4 and the name of the O2 member of CylinderGasComponentsEnum. Any
                        ' of these means a blank vendor is expected.
                        Dim gasType As String = qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)
                        ' blank Cyl vendor is accepted.
                        If gasType = "HG" _
                        OrElse gasType = "N1" _
                        OrElse gasType = "N2" _
                        OrElse gasType = "O1" _
                        OrElse gasType = GasTypeCodeUtilities.CylinderGasComponentsEnum.O2.ToString _
                        OrElse gasType = "O4" Then
                            cylVendorExpected = False
                        End If
                        ' With an exempt code, a filled vendor is warned about only when an
                        ' upscale injection record exists. Without one, a blank vendor is Serious
                        ' and is named by gas code when a code is given. A filled vendor over 8
                        ' characters is a warning.
                        If Not cylVendorExpected Then
                            If qaCal.HasUpscaleInjectionRecord _
                            AndAlso Not String.IsNullOrEmpty(qaCal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                                conflicts.Add("BCC-0412", _
                                              String.Format("Cylinder vendor should be blank for gas code {0}.", gasType), _
                                              CalConflictSeverity.Warning, qaCal, upscaleCylVendorEntry, Nothing)
                            End If
                        ElseIf String.IsNullOrEmpty(qaCal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            If Not String.IsNullOrEmpty(gasType) Then
                                ' Cylinder vendor is required for those gas types above.
                                conflicts.Add("BCC-0413", _
                                              String.Format("Cylinder vendor is required for gas code {0}.", gasType), _
                                              CalConflictSeverity.Serious, qaCal, upscaleCylVendorEntry, Nothing)
                            Else
                                conflicts.Add("BCC-0414", _
                                              String.Format("Cylinder vendor is required for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                              CalConflictSeverity.Serious, qaCal, upscaleCylVendorEntry, Nothing)
                            End If
                        ElseIf qaCal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale).Length > 8 Then
                            conflicts.Add("BCC-0415", _
                                          String.Format("Cylinder vendor '{0}' exceeds 8 characters.", qaCal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)), _
                                          CalConflictSeverity.Warning, _
                                          qaCal, upscaleCylVendorEntry, Nothing)
                        End If
                End Select
            End If
        Next

        Return status
    End Function

    ''' <summary>
    ''' Validates the upscale cylinder gas type code. A code given for DP, FLOW, H2O or PM gets a
    ''' warning. For gas components it requires a code, converts legacy codes with an Info note, and
    ''' lists format errors for other codes. It then checks that the code, after any conversion,
    ''' contains the component's pollutant.
    ''' </summary>
    Public Function CylinderGasCodeCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        Dim status As Boolean = True

        Dim upscaleCylGasCodeEntry As New List(Of CalAffectedEntry)
        upscaleCylGasCodeEntry.Add(CalAffectedEntry.UpscaleCylGasType)

        If rawQAData Is Nothing Then
            Return status
        End If

        For Each qaCal As IDailyQAData In rawQAData
            If qaCal.ComponentType.HasValue Then
                Select Case qaCal.ComponentType.GetValueOrDefault
                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, _
                         ComponentTypeCodeType.H2O, ComponentTypeCodeType.PM
                        If Not String.IsNullOrEmpty(qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                            ' Generate warning that the input is unexpected.
                            conflicts.Add("BCC-0416", _
                                          String.Format("Cylinder gas codes are not reported for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                          CalConflictSeverity.Warning, qaCal, upscaleCylGasCodeEntry, Nothing)
                        End If
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, _
                         ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                        Dim gasCode As String = qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)
                        ' A blank code is reported as required, and none of the later checks run
                        ' for it.
                        If String.IsNullOrEmpty(gasCode) Then
                            If Not qaCal.HasUpscaleInjectionRecord OrElse String.IsNullOrEmpty(qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                                conflicts.Add("BCC-0417", _
                                              String.Format("Cylinder gas code is required for a {0} component.", qaCal.ComponentType.ToString), _
                                              CalConflictSeverity.Serious, qaCal, upscaleCylGasCodeEntry, Nothing)
                            Else
                                conflicts.Add("BCC-0418", _
                                              String.Format("'{0}' is an unknown gas code.", qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)), _
                                              CalConflictSeverity.Serious, qaCal, upscaleCylGasCodeEntry, Nothing)
                            End If
                        Else

                            ' Check for legacy code.
                            If GasTypeCodeUtilities.IsLegacyGasCode(gasCode) Then
                                ' A legacy code is parsed into LegacyGasTypeCodesEnum by its exact
                                ' text and converted. The later pollutant test uses the converted
                                ' code, and the note shows old and new. Format errors are sought
                                ' only for codes that are not legacy, and each error string
                                ' becomes its own Serious conflict.
                                gasCode = GasTypeCodeUtilities.ConvertLegacyCode(CType([Enum].Parse(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), gasCode), GasTypeCodeUtilities.LegacyGasTypeCodesEnum))
                                conflicts.Add("BCC-0428",
                                              String.Format("Gas Code '{0}' is obsolete and will be replaced with '{1}'.", qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale), gasCode),
                                              CalConflictSeverity.Info, qaCal, upscaleCylGasCodeEntry, Nothing)
                            Else
                                Dim codeErrors As List(Of String) = GasTypeCodeUtilities.FindGasTypeCodeErrors(gasCode)
                                If Not codeErrors Is Nothing AndAlso codeErrors.Count > 0 Then
                                    For Each err As String In codeErrors
                                        conflicts.Add("BCC-0429", err, _
                                                          CalConflictSeverity.Serious, qaCal, upscaleCylGasCodeEntry, Nothing)
                                    Next
                                End If
                            End If

                            ' Starts True so types outside the four gas cases never fail; each
                            ' GasTypeCodeUtilities call decides for its own pollutant.
                            Dim GasCodeIsExpected As Boolean = True

                            Select Case qaCal.ComponentType.GetValueOrDefault
                                Case ComponentTypeCodeType.CO2
                                    GasCodeIsExpected = GasTypeCodeUtilities.GasCodeContainsCO2(gasCode)
                                Case ComponentTypeCodeType.NOX
                                    GasCodeIsExpected = GasTypeCodeUtilities.GasCodeContainsNX(gasCode)
                                Case ComponentTypeCodeType.O2
                                    GasCodeIsExpected = GasTypeCodeUtilities.GasCodeContainsO2(gasCode)
                                Case ComponentTypeCodeType.SO2
                                    GasCodeIsExpected = GasTypeCodeUtilities.GasCodeContainsSO2(gasCode)
                            End Select

                            If Not GasCodeIsExpected Then
                                ' QAGasCode and Component is not consistent.
                                ' Gas code of EM is not expected to include this pollutant.

                                conflicts.Add("BCC-0414",
                                          String.Format("Gas Code {0} is inconsistent with a {1} component.", gasCode, qaCal.ComponentType.Value.ToString),
                                          CalConflictSeverity.Warning, qaCal, upscaleCylGasCodeEntry, Nothing)

                            End If
                        End If


                End Select
            End If
        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks if the cylinder is expired.
    ''' </summary>
    ''' <remarks>
    ''' Optional
    ''' Main key cylinder expiration date >= the Daily CAL summary date excluding Hg
    ''' </remarks>
    Public Function CylinderExpirationCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Checks the upscale cylinder expiration date. A date given for DP, FLOW, H2O or PM gets a
        ' warning. For gas components a blank date is expected only with gas code HG. Otherwise
        ' the date must be present and not earlier than the summary date. Every outcome is a
        ' warning, and status stays True.
        Dim status As Boolean = True

        Dim upscaleCylExpirationEntry As New List(Of CalAffectedEntry)
        upscaleCylExpirationEntry.Add(CalAffectedEntry.UpscaleCylExpiration)

        If rawQAData Is Nothing Then
            Return status
        End If

        For Each qaCal As IDailyQAData In rawQAData
            If qaCal.ComponentType.HasValue Then
                Select Case qaCal.ComponentType.GetValueOrDefault
                    Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW, _
                         ComponentTypeCodeType.H2O, ComponentTypeCodeType.PM
                        Dim certDate As Nullable(Of Date) = qaCal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale)
                        If certDate.HasValue Then
                            ' Generate warning that the input is unexpected.
                            conflicts.Add("BCC-0420", _
                                          String.Format("Cylinder expiration is not reported for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                          CalConflictSeverity.Warning, qaCal, upscaleCylExpirationEntry, Nothing)
                        End If
                    Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, _
                         ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                        Dim certDateExpected As Boolean = True
                        Dim gasType As String = qaCal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)
                        ' HG is matched by exact text only, so a lower-case code is treated like
                        ' any other gas and needs a date.
                        If gasType = "HG" Then
                            ' Blank Cylinder expiration date is accepted.
                            certDateExpected = False
                        End If
                        If Not certDateExpected Then
                            Dim certDate As Nullable(Of Date) = qaCal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale)
                            If certDate.HasValue Then
                                conflicts.Add("BCC-0421", _
                                              String.Format("Cylinder expiration should be blank for gas code {0}.", gasType), _
                                              CalConflictSeverity.Warning, qaCal, upscaleCylExpirationEntry, Nothing)
                            End If
                        Else
                            Dim certDate As Nullable(Of Date) = qaCal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale)
                            If Not certDate.HasValue Then
                                If Not String.IsNullOrEmpty(gasType) Then
                                    ' Cylinder expiration is required for those gas types above.
                                    conflicts.Add("BCC-0422", _
                                                  String.Format("Cylinder expiration is required for gas code {0}.", gasType), _
                                                  CalConflictSeverity.Warning, qaCal, upscaleCylExpirationEntry, Nothing)
                                Else
                                    conflicts.Add("BCC-0423", _
                                                  String.Format("Cylinder expiration is required for a {0} component.", qaCal.ComponentType.Value.ToString), _
                                                  CalConflictSeverity.Warning, qaCal, upscaleCylExpirationEntry, Nothing)
                                End If
                            Else
                                certDate = qaCal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale)
                                ' Only calendar dates are compared. A cylinder expiring on the
                                ' summary day passes, and one that expired the day before fails.
                                If certDate.Value.Date < qaCal.SummaryTime.Date Then
                                    conflicts.Add("BCC-0424", _
                                                  String.Format("Cylinder expired."), _
                                                  CalConflictSeverity.Warning, qaCal, upscaleCylExpirationEntry, Nothing)
                                End If
                            End If
                        End If
                End Select
            End If
        Next

        Return status
    End Function

    ''' <summary>
    ''' Checks if duplicate cylinder IDs are used.  Same cyl id should be paired with the same res, exp, and gas type.
    ''' </summary>
    Public Function CylinderDuplicateCheck_Run(ByVal rawQAData As List(Of IDailyQAData), ByVal conflicts As CalConflictList) As Boolean

        ' Groups records by upscale cylinder vendor and ID and, within each cylinder, by gas type
        ' code plus expiration. When a cylinder shows more than one such combination, every record
        ' that used it is flagged, including those that share the most common combination.
        Dim status As Boolean = True

        Dim affectedEntries As New List(Of CalAffectedEntry)
        affectedEntries.Add(CalAffectedEntry.UpscaleCylID)
        affectedEntries.Add(CalAffectedEntry.UpscaleCylVendor)
        affectedEntries.Add(CalAffectedEntry.UpscaleCylExpiration)
        affectedEntries.Add(CalAffectedEntry.UpscaleCylGasType)

        If rawQAData Is Nothing Then
            Return status
        End If

        Dim resultKey As String = ""
        Dim resultCylinder As String = ""
        ' The outer key is vendor:ID. The inner key is gas code:expiration, and it holds the
        ' records that reported exactly that combination.
        Dim combinationsByCylinder As New Dictionary(Of String, Dictionary(Of String, List(Of IDailyQAData)))

        For Each dailyQACal In rawQAData

            resultKey = ""
            resultCylinder = ""

            If Not String.IsNullOrEmpty(dailyQACal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)) _
            AndAlso Not String.IsNullOrEmpty(dailyQACal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale)) Then
                ' resultKey needs both vendor and ID, and resultCylinder needs both gas code and
                ' expiration. A record missing any of the four takes no part.
                resultKey = String.Format("{0}:{1}", dailyQACal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale), dailyQACal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale))
            End If

            If Not String.IsNullOrEmpty(dailyQACal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)) _
            AndAlso dailyQACal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                ' The expiration is rendered with ToString under the current culture, and the gas
                ' code is used as given. So "hg" and "HG" count as different combinations.
                resultCylinder = String.Format("{0}:{1}", _
                         dailyQACal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale), _
                         dailyQACal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale).ToString)
            End If

            If Not String.IsNullOrEmpty(resultKey) AndAlso Not String.IsNullOrEmpty(resultCylinder) Then
                ' A new cylinder gets its outer entry and first inner list together. A known
                ' cylinder only gets a new inner list for an unseen combination.
                If Not combinationsByCylinder.ContainsKey(resultKey) Then
                    combinationsByCylinder.Add(resultKey, New Dictionary(Of String, List(Of IDailyQAData)))
                    combinationsByCylinder(resultKey).Add(resultCylinder, New List(Of IDailyQAData))
                ElseIf Not combinationsByCylinder(resultKey).ContainsKey(resultCylinder) Then
                    combinationsByCylinder(resultKey).Add(resultCylinder, New List(Of IDailyQAData))
                End If
                combinationsByCylinder(resultKey)(resultCylinder).Add(dailyQACal)
            End If

        Next

        For Each upscaleID As String In combinationsByCylinder.Keys
            Dim combinations As Dictionary(Of String, List(Of IDailyQAData)) = combinationsByCylinder(upscaleID)
            ' Example: cylinder X from vendor V used by three records, two with expiration E1 and
            ' one with E2, gives three BCC-0425 warnings, one for each record.
            If combinations.Keys.Count > 1 Then
                For Each upscaleInfo As String In combinations.Keys
                    For Each dailyQACal As IDailyQAData In combinations(upscaleInfo)
                        conflicts.Add("BCC-0425", _
                            String.Format("Daily cals show different expiration dates or gas type codes for cylinder {0} from vendor {1}. All daily cals using this cylinder should have the same expiration date and gas type code.", dailyQACal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale), dailyQACal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)), _
                                         CalConflictSeverity.Warning, dailyQACal, affectedEntries, Nothing)
                    Next
                Next
            End If
        Next

        Return status
    End Function
#End Region

End Module
