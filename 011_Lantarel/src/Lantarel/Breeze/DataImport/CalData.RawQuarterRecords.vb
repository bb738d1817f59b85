' Retrieves a calendar quarter's daily calibration and interference-check records from CeDAR and
' turns them into IDailyQAData rows. GetRawCalTableDataForQuarter reads raw CalRecords itself. It
' pairs consecutive records of the same calibration block that differ in gas level into one row,
' holding each record for one step until its partner is known. AddLoneCalRecord writes any record
' that found no partner. The other three public functions only build PID and CID lists and pass
' the retrieval to GetRawDailyQAByTimePIDCID. Each public function derives the quarter's first and
' last date from anyDateInQtr and raises warnings when the cal or interference-check PIDs it needs
' are not configured.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

#Region "Retrieve Records for a Quarter"

    ' Returns False if calData is nothing.
    Public Shared Function GetRawCalTableDataForQuarter(calData As List(Of IDailyQAData),
                                                        mp As MonitoringPlan,
                                                        di As DIWrapper,
                                                        breezeConfig As BreezeHourlyConfigDictionary,
                                                        anyDateInQtr As DateTime) As Boolean
        ' No shown statement sets this to False. Every exit other than the Nothing-calData branch
        ' returns True, including the early returns when nothing is configured or no records come
        ' back.
        Dim pr_success As Boolean = True

        ' calData is the output and is filled in place. Rows are appended after whatever the list
        ' already holds.
        If Not calData Is Nothing Then

            ' Calculate the first and last dates in the quarter.
            Dim firstDateOfQuarter As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
            Dim lastDateOfQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

            ' ===================== Build the list of Cals to Retrieve ========================
            ' Start off the internal list of Unit Id, ComponentIDs, CalPIDs for processing. 
            ' First, build the list of CalPIDs.
            Dim calPIDs As New List(Of Integer)
            ' A Nothing array means no daily cal PIDs are configured. Processing still continues
            ' so that interference-check PIDs can be gathered below.
            Dim allCalsCalPIDs() As Integer = GetCalsForQuarter_GetCalPIDs(mp, di, breezeConfig)
            'All other retrievals depend on the presence of the Cals.
            If allCalsCalPIDs Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0376", "No daily cals are available in CeDAR.")
                MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0377", "40CFR75 daily cals are not configured in CeDAR.")
            Else
                ' Fill in the calPIDs.
                For Each calPID As Integer In allCalsCalPIDs
                    calPIDs.Add(calPID)
                Next
            End If

            ' Check for a stack flow monitoring system.
            Dim hasNonFuelStackFlowMS As Boolean = False
            ' Stops at the first unit, stack or pipe that has an NFS-coded flow system defined
            ' within the quarter. The flag only decides the warnings below and the early return.
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
                If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.FLOW, "NFS", _
                                                  firstDateOfQuarter, lastDateOfQuarter) Then
                    hasNonFuelStackFlowMS = True
                    Exit For
                End If
            Next

            ' Build a collection of PIDs for Interference Checks if the Monitoring Plan has them.
            Dim allInterferenceCheckPIDs As Integer() = GetInterferenceCheckForQuarter_GetCalPIDs(mp, di, breezeConfig)
            ' Missing interference checks are only reported when a flow system exists, since
            ' without one they are not expected.
            If allInterferenceCheckPIDs Is Nothing Then
                If hasNonFuelStackFlowMS Then
                    MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0378", "No interference checks are available in CeDAR.")
                    MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0379", "A stack flow monitoring system is defined in the monitoring plan, but 40CFR75 inteference checks are not configured in CeDAR.")
                End If
            Else
                For Each calPID As Integer In allInterferenceCheckPIDs
                    calPIDs.Add(calPID)
                Next
            End If

            ' Returns early only when both PID sources are missing and there is no flow system.
            ' With a flow system but no PIDs at all, the query below still runs with an empty PID
            ' array.
            If allCalsCalPIDs Is Nothing AndAlso allInterferenceCheckPIDs Is Nothing AndAlso Not hasNonFuelStackFlowMS Then
                Return pr_success
            End If

            ' Maps CalPID to the minute offset used below to fill a missing InjEndTStamp. A CalPID
            ' absent from the map falls back to an offset of 0.
            Dim injectionOffsetsByCalPID As Dictionary(Of Integer, Integer) = GetInjectionOffsets(breezeConfig)

            ' Per-call caches, so each PID's unit ID and each PID/CID pair's label and component
            ' type are resolved only once. The two PID/CID dictionaries are always added to
            ' together, so a key found in one is present in the other.
            Dim unitIDByPID As New Dictionary(Of Integer, String)
            Dim paramNameByCidPid As New Dictionary(Of String, String)
            Dim paramCompTypeByCidPid As New Dictionary(Of String, Nullable(Of ComponentTypeCodeType))

            ' Retrieve the Cal Records from CeDAR.
            Dim calRecords As ICollection(Of CalRecord) = Nothing

            ' The window starts one hour before the quarter. This lets a calibration block that
            ' begins just before the boundary still pair with its record inside the quarter. Rows
            ' are filtered back to the quarter by SummaryTime before being added.
            calRecords = Lantarel.Common.CedarAxBridge.CalData.GetCalRecords(di.SelectedDahs_DataDBName, _
                                               firstDateOfQuarter.AddHours(-1), _
                                               lastDateOfQuarter, True, _
                                               calPIDs.ToArray, Nothing, Nothing)

            ' No records, or a Nothing result, counts as success with nothing added.
            If calRecords Is Nothing OrElse calRecords.Count = 0 Then
                ' Then there's nothing to do.
                Return pr_success
            End If

            ' previousRecord holds a record that is waiting for a partner. The previous* values
            ' below keep the unit, label and component type computed for it, because the current*
            ' values are overwritten on the next pass.
            Dim previousRecord As CalRecord = Nothing

            Dim currentUnitID As String = ""
            Dim currentParamName As String = ""
            Dim currentComponentTypeCode As Nullable(Of ComponentTypeCodeType) = Nothing
            Dim previousUnitID As String = ""
            Dim previousParamName As String = ""
            Dim previousComponentTypeCode As Nullable(Of ComponentTypeCodeType) = Nothing

            For Each thisRecord As CalRecord In calRecords

                ' Find the USP based on the PID in the CalRecord.
                If unitIDByPID.ContainsKey(thisRecord.AffectedPID) Then
                    currentUnitID = unitIDByPID.Item(thisRecord.AffectedPID)
                Else
                    ' A unit ID is cached after its first lookup, whatever the lookup returned.
                    currentUnitID = di.Utils_GetEDRUnitIDForCedarUnit(thisRecord.AffectedPID)
                    unitIDByPID.Add(thisRecord.AffectedPID, currentUnitID)
                End If

                ' Find the ParamName.
                Dim cidPidKey As String = String.Format("PID:{0}-CID:{1}", thisRecord.AffectedPID, thisRecord.CID)
                ' The key joins both IDs. For example, PID 12 with CID A01 gives "PID:12-CID:A01",
                ' so the same PID under two components gets two labels.
                If paramNameByCidPid.ContainsKey(cidPidKey) Then
                    currentParamName = paramNameByCidPid.Item(cidPidKey)
                    currentComponentTypeCode = paramCompTypeByCidPid.Item(cidPidKey)
                Else
                    ' Get the USP from MP.
                    Dim thisUSP As IUnitStackPipe = mp.FindUnitStackPipe_(currentUnitID)

                    ' Get the CD and CDS from MP.
                    Dim thisCD As ComponentData = Nothing
                    ' If the unit ID matches no unit, stack or pipe in the plan, thisCD stays
                    ' Nothing and the label falls back to the DAHS parameter name.
                    If Not thisUSP Is Nothing Then
                        thisCD = thisUSP.FindComponent_(thisRecord.CID)
                    End If

                    ' Format the ParamName.
                    If Not thisCD Is Nothing Then
                        ' Recognised component types get a fixed label and keep their type code.
                        ' Any other type, like a missing component, uses the DAHS parameter name
                        ' and a Nothing type code.
                        Select Case thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.CO2
                                currentParamName = "CO2 %"
                                currentComponentTypeCode = thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.NOX
                                currentParamName = "NOx ppm"
                                currentComponentTypeCode = thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.O2
                                currentParamName = "O2 %"
                                currentComponentTypeCode = thisCD.ComponentTypeCode
                                ' Only DRY and WET add a suffix. For example, a DRY basis gives
                                ' "O2 % Dry", while a NULL or other basis leaves "O2 %".
                                If thisCD.BasisCode <> BasisCodeType.NULL Then
                                    Select Case thisCD.BasisCode
                                        Case BasisCodeType.DRY
                                            currentParamName &= " Dry"
                                        Case BasisCodeType.WET
                                            currentParamName &= " Wet"
                                    End Select
                                End If

                            Case ComponentTypeCodeType.SO2
                                currentParamName = "SO2 ppm"
                                currentComponentTypeCode = thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.PM
                                currentParamName = "PM mgscm"
                                currentComponentTypeCode = thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.DP
                                currentParamName = "DeltaP ""H2O"
                                currentComponentTypeCode = thisCD.ComponentTypeCode

                            Case ComponentTypeCodeType.FLOW
                                currentParamName = "Stack Flow"
                                currentComponentTypeCode = thisCD.ComponentTypeCode
                                ' thisUSP is known to be non-null here because thisCD came from
                                ' it. Spans are looked up at the timestamp of the first record
                                ' seen for this PID/CID pair. Because the label is cached, later
                                ' records in the quarter reuse it. Each returned span appends its
                                ' own unit, so two spans in scfh and kscfh give "Stack Flow scfh
                                ' kscfh". A unit not listed adds nothing.
                                Dim spans As List(Of MonitoringSpanData) = thisUSP.FindSpans_(SpanComponentTypeCodeType.FLOW, thisRecord.TStamp)
                                If Not spans Is Nothing Then
                                    For Each span As MonitoringSpanData In spans
                                        Select Case span.SpanUnitsOfMeasureCode
                                            Case SpanUnitsOfMeasureCodeType.H2O_NULL
                                                currentParamName &= " ""H2O"
                                            Case SpanUnitsOfMeasureCodeType.ACFH
                                                currentParamName &= " acfh"
                                            Case SpanUnitsOfMeasureCodeType.ACFM
                                                currentParamName &= " acfm"
                                            Case SpanUnitsOfMeasureCodeType.AFPM
                                                currentParamName &= " afpm"
                                            Case SpanUnitsOfMeasureCodeType.AMSEC
                                                currentParamName &= " amsec"
                                            Case SpanUnitsOfMeasureCodeType.KACFH
                                                currentParamName &= " kacfh"
                                            Case SpanUnitsOfMeasureCodeType.KACFM
                                                currentParamName &= " kacfm"
                                            Case SpanUnitsOfMeasureCodeType.KAFPM
                                                currentParamName &= " kafpm"
                                            Case SpanUnitsOfMeasureCodeType.KSCFH
                                                currentParamName &= " kscfh"
                                            Case SpanUnitsOfMeasureCodeType.KSCFM
                                                currentParamName &= " kscfm"
                                            Case SpanUnitsOfMeasureCodeType.KSFPM
                                                currentParamName &= " ksfpm"
                                            Case SpanUnitsOfMeasureCodeType.MACFH
                                                currentParamName &= " macfh"
                                            Case SpanUnitsOfMeasureCodeType.MSCFH
                                                currentParamName &= " mscfh"
                                            Case SpanUnitsOfMeasureCodeType.SCFH
                                                currentParamName &= " scfh"
                                            Case SpanUnitsOfMeasureCodeType.SCFM
                                                currentParamName &= " scfm"
                                            Case SpanUnitsOfMeasureCodeType.SFPM
                                                currentParamName &= " sfpm"
                                            Case SpanUnitsOfMeasureCodeType.SMSEC
                                                currentParamName &= " smsec"
                                        End Select
                                    Next
                                End If
                            Case Else
                                ' Labels for unrecognised types come from the DAHS by the record's
                                ' affected PID, not its CID.
                                currentParamName = di.Param_Name(thisRecord.AffectedPID)
                                currentComponentTypeCode = Nothing
                        End Select
                    Else
                        currentParamName = di.Param_Name(thisRecord.AffectedPID)
                        currentComponentTypeCode = Nothing
                    End If

                    ' Caching happens after the label is built, so every later record with this
                    ' PID/CID pair skips the plan and span lookups.
                    paramNameByCidPid.Add(cidPidKey, currentParamName)
                    paramCompTypeByCidPid.Add(cidPidKey, currentComponentTypeCode)
                End If

                ' Fill in a reasonable default for InjEndTStamp based on program calibration offset.
                If Not thisRecord.InjEndTStamp.HasValue Then
                    Dim injOff As Integer = 0
                    ' If the CalPID is not in the map, injOff ends up 0, so the end stamp equals
                    ' TStamp. With an offset of 15, a record at 08:00 gets 08:15. The record in
                    ' calRecords itself is changed.
                    injectionOffsetsByCalPID.TryGetValue(thisRecord.CalPID, injOff)
                    thisRecord.InjEndTStamp = thisRecord.TStamp.AddMinutes(injOff)
                End If

                ' A held record is either completed by this one or written alone. With nothing
                ' held, this record is either written at once or held.
                If Not previousRecord Is Nothing Then
                    Dim isSameGasLevel As Boolean = True
                    Dim isContinuation As Boolean
                    ' Check to see if this is a continuation of previous record.
                    With previousRecord
                        ' A continuation must match to the minute, though the year is not
                        ' compared. It must also share the affected PID, analyzer scale and online
                        ' status. Instrument spans must be equal, or both missing.
                        If .TStamp.Month = thisRecord.TStamp.Month AndAlso .TStamp.Day = thisRecord.TStamp.Day AndAlso
                           .TStamp.Hour = thisRecord.TStamp.Hour AndAlso .TStamp.Minute = thisRecord.TStamp.Minute AndAlso
                           .AffectedPID = thisRecord.AffectedPID AndAlso .AnalyzerScale = thisRecord.AnalyzerScale AndAlso
                           ((Not .InstrumentSpan.HasValue AndAlso Not thisRecord.InstrumentSpan.HasValue) OrElse
                            (.InstrumentSpan.HasValue AndAlso thisRecord.InstrumentSpan.HasValue AndAlso
                             .InstrumentSpan.Value = thisRecord.InstrumentSpan.Value)) AndAlso
                           .OnlineStatus = thisRecord.OnlineStatus Then
                            ' When either CID is non-empty, the CIDs must be equal. Two empty CIDs
                            ' count as a match.
                            If Not String.IsNullOrEmpty(.CID) OrElse Not String.IsNullOrEmpty(thisRecord.CID) Then
                                isContinuation = (.CID = thisRecord.CID)
                            Else
                                isContinuation = True
                            End If
                        Else
                            isContinuation = False
                        End If
                        ' The gas level is compared whether or not the record continues the block.
                        isSameGasLevel = (.GasLevel = thisRecord.GasLevel)
                    End With

                    ' For example, a Zero reading at 08:00 followed by an Upscale reading at 08:00
                    ' on the same PID gives one row, with the held record first and this one
                    ' second. The current* label and type also describe the held record, because a
                    ' continuation shares its PID and any CID. Clearing previousRecord means a
                    ' third record in the block starts a new pairing.
                    If isContinuation AndAlso Not isSameGasLevel Then

                        ' Add the row one row late in case there's yet another record in the block.
                        Dim qaData As New RawAccessDBDailyQAData(currentUnitID, currentParamName,
                                                                 previousRecord, currentComponentTypeCode, thisRecord)
                        ' make sure the qa data is actually in the quarter.  (since we want calRecord started earlier)
                        If qaData.SummaryTime >= firstDateOfQuarter AndAlso qaData.SummaryTime <= lastDateOfQuarter Then
                            calData.Add(qaData)
                        End If
                        'Mark this one as added.
                        previousRecord = Nothing
                    Else
                        ' The held record found no partner, so it is written alone. The current
                        ' record is then held in its place.
                        AddLoneCalRecord(calData, previousRecord, previousUnitID, previousParamName, previousComponentTypeCode,
                                         firstDateOfQuarter, lastDateOfQuarter)

                        ' Clean up in case the current reading is not an END reading.
                        previousRecord = thisRecord
                        ' Set previous Unit ID and ParamName for the next loop.
                        previousUnitID = currentUnitID
                        ' These values are saved so the held record is written with its own label
                        ' if its partner never comes.
                        previousParamName = currentParamName
                        previousComponentTypeCode = currentComponentTypeCode
                    End If
                Else
                    ' We have one single reading, so just add and move on.
                    ' Single digital outputs
                    If thisRecord.AnalyzerScale = CalAnalyzerScale.MULTI Then

                        ' A MULTI-scale record with nothing held is written at once as a
                        ' one-record row. If something was held, it is instead held itself and
                        ' written later through AddLoneCalRecord.
                        Dim qaData As New RawAccessDBDailyQAData(currentUnitID, currentParamName, thisRecord,
                                                                 currentComponentTypeCode, Nothing)
                        If qaData.SummaryTime >= firstDateOfQuarter AndAlso qaData.SummaryTime <= lastDateOfQuarter Then
                            calData.Add(qaData)
                        End If
                        previousRecord = Nothing
                    Else
                        ' Read another record
                        previousRecord = thisRecord
                        'Set previous Unit ID and ParamName for the next loop.
                        previousUnitID = currentUnitID
                        previousParamName = currentParamName
                        previousComponentTypeCode = currentComponentTypeCode
                    End If
                End If
            Next

            ' Leftover records.
            If Not previousRecord Is Nothing Then
                ' A record still held after the loop never found a partner. It is written alone.
                AddLoneCalRecord(calData, previousRecord, previousUnitID, previousParamName, previousComponentTypeCode,
                                 firstDateOfQuarter, lastDateOfQuarter)
            End If
        Else
            ' Only a Nothing output list gives False.
            Return False
        End If

        Return pr_success
    End Function

    ''' <summary>
    ''' Adds a cal record that found no partner as a row of its own, if its time is in the quarter.
    ''' A MULTI-scale record always goes in the first slot, whatever its gas level. Otherwise a zero
    ''' reading goes first and a low or upscale reading second, and any other gas level fills
    ''' neither slot.
    ''' </summary>
    Private Shared Sub AddLoneCalRecord(calData As List(Of IDailyQAData), record As CalRecord, unitID As String,
                                        paramName As String, componentTypeCode As Nullable(Of ComponentTypeCodeType),
                                        firstDateOfQuarter As DateTime, lastDateOfQuarter As DateTime)
        ' Exactly one slot is filled for MULTI, Zero, Low and Upscale records. For any other gas
        ' level both slots stay Nothing, and the row is still built and passed to the quarter
        ' check.
        Dim zeroRecord As CalRecord = Nothing
        Dim highRecord As CalRecord = Nothing
        ' For example, a non-MULTI Low reading lands in the second slot, and a MULTI reading lands
        ' in the first slot even when its gas level is Upscale.
        Select Case record.AnalyzerScale
            Case CalAnalyzerScale.MULTI
                zeroRecord = record
            Case Else
                Select Case record.GasLevel
                    Case CalGasLevel.Zero
                        zeroRecord = record
                    Case CalGasLevel.Low, CalGasLevel.Upscale
                        highRecord = record
                End Select
        End Select

        ' Uses the unit and label computed when the record was first seen, which the caller passes
        ' from its previous* values.
        Dim qaData As New RawAccessDBDailyQAData(unitID, paramName, zeroRecord, componentTypeCode, highRecord)
        ' make sure the qa data is actually in the quarter.  (since we want calRecord started earlier)
        If qaData.SummaryTime >= firstDateOfQuarter AndAlso qaData.SummaryTime <= lastDateOfQuarter Then
            calData.Add(qaData)
        End If
    End Sub

    ''' <summary>
    ''' Gets All DailyQA Data except for Span Change Data.
    ''' Used so Daily QA can be automatically filled via Rectangle Populator.
    ''' </summary>
    ''' <param name="mp">The mp.</param>
    ''' <param name="di">The di.</param>
    ''' <param name="breezeConfig">The breeze config.</param>
    ''' <param name="anyDateInQtr">Any date in qtr.</param>
    Public Shared Function GetRawDailyQADataForQuarter(ByVal mp As MonitoringPlan,
                                                       ByVal di As DIWrapper,
                                                       ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                       ByVal anyDateInQtr As DateTime) As List(Of IDailyQAData)

        ' The quarter bounds feed the CEM and flow-system checks and the retrieval window.
        Dim firstDateOfQuarter As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim lastDateOfQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

        ' ===================== Build the PID, CID List ========================
        Dim allCalsCalPIDs() As Integer = GetCalsForQuarter_GetCalPIDs(mp, di, breezeConfig)
        Dim calPIDs As New List(Of Integer)

        'All other retrievals depend on the presence of the cals.
        If allCalsCalPIDs Is Nothing Then
            ' The CEM method is checked at both ends of the quarter. A CEM method at either
            ' boundary turns missing cals into a user warning, and otherwise only a debug message
            ' is raised.
            If mp.IsCEMMethodDefined_(firstDateOfQuarter) OrElse
                mp.IsCEMMethodDefined_(lastDateOfQuarter) Then
                ' No cals, but Cems exist

                MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0442",
                             "No daily cals are available in Cedar.")
                MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0443",
                             "40CFR75 daily cals are not configured in Cedar.")
            Else
                ' No cals because no cems defined in monitor plan
                MessageRaising.RaiseMessage(SeverityLevel.DEBUG, UserDisplayLevel.NMY, "BDI-0537",
                             "No daily cals are available in Cedar. No CEMs are defined in monitor plan.")

            End If
        Else
            ' Fill in the calPIDs.
            For Each calPID As Integer In allCalsCalPIDs
                calPIDs.Add(calPID)
            Next
        End If

        'Check for a stack flow monitoring system.
        Dim hasNonFuelStackFlowMS As Boolean = False
        ' Same NFS flow-system test as in the cal-table path. Here it only decides whether missing
        ' interference checks are reported.
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.FLOW, "NFS",
                                              firstDateOfQuarter, lastDateOfQuarter) Then
                hasNonFuelStackFlowMS = True
                Exit For
            End If
        Next

        'Fill in interference check PIDs if the monitoring plan has them.
        Dim allInterferenceCheckPIDs As Integer() = GetInterferenceCheckForQuarter_GetCalPIDs(mp, di, breezeConfig)

        ' Missing interference checks produce no return here. The function goes on with whatever
        ' cal PIDs it has.
        If allInterferenceCheckPIDs Is Nothing Then
            If hasNonFuelStackFlowMS Then
                MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0444",
                             "No interference checks are available in Cedar.")
                MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0445",
                             "40CFR75 daily intereference checks are not configured in Cedar.")
            End If
        Else
            ' Fill in the calPIDs.
            For Each calPID As Integer In allInterferenceCheckPIDs
                calPIDs.Add(calPID)
            Next
        End If

        ' An empty CID list is passed here, whereas the cal-check and interference-check functions
        ' pass CIDs taken from the plan.
        Dim cidNotSet As New List(Of String)
        ' Runs even when both PID sources were missing, in which case calPIDs is empty.
        Dim dailyQAData As List(Of IDailyQAData) = GetRawDailyQAByTimePIDCID(mp, di, breezeConfig,
                                                                         firstDateOfQuarter,
                                                                         lastDateOfQuarter, calPIDs,
                                                                         cidNotSet)

        Return dailyQAData

    End Function

    ''' <summary>
    ''' Gets the raw cal checks for quarter.
    ''' </summary>
    ''' <param name="mp">The mp.</param>
    ''' <param name="di">The di.</param>
    ''' <param name="breezeConfig">The breeze config.</param>
    ''' <param name="anyDateInQtr">Any date in qtr.</param>
    ''' <returns></returns>
    Public Shared Function GetRawCalChecksForQuarter(ByVal mp As MonitoringPlan,
                                                     ByVal di As DIWrapper,
                                                     ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                     ByVal anyDateInQtr As DateTime) As List(Of IDailyQAData)

        ' The bounds drive both the plan's CID lookup and the retrieval window.
        Dim firstDateOfQuarter As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim lastDateOfQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

        'Getting All Cals By CID
        Dim allCalsCids() As String = GetCalsForQuarter_GetCIDs(mp, firstDateOfQuarter,
                                                                lastDateOfQuarter)

        Dim cids As New List(Of String)
        ' With no CIDs in the plan for the quarter, an empty list is returned before any PID
        ' check, so no warning is raised.
        If allCalsCids Is Nothing OrElse allCalsCids.Length = 0 Then
            Return New List(Of IDailyQAData)
        End If

        For Each value As String In allCalsCids
            cids.Add(value)
        Next

        Dim allCalsCalPIDs() As Integer = GetCalsForQuarter_GetCalPIDs(mp, di, breezeConfig)
        Dim calPIDs As New List(Of Integer)

        'All other retrievals depend on the presence of the cals.
        If allCalsCalPIDs Is Nothing Then
            ' Log an error for the cals.
            MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0446",
                         "No daily cals are available in Cedar.")
            MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0447",
                         "40CFR75 daily cals are not configured in Cedar.")
            ' Missing cal PIDs return Nothing, not an empty list, so callers see a different
            ' result from the no-CID case above.
            Return Nothing
        Else
            ' Fill in the calPIDs.
            For Each calPID As Integer In allCalsCalPIDs
                calPIDs.Add(calPID)
            Next
        End If

        ' Only daily cal PIDs are passed. Interference-check PIDs are left out of this path.
        Dim dailyQAData As List(Of IDailyQAData) = GetRawDailyQAByTimePIDCID(mp, di, breezeConfig, firstDateOfQuarter,
                                                                         lastDateOfQuarter, calPIDs, cids)

        Return dailyQAData

    End Function

    'GETTING INTERFERENCE CHECKS AND POPULATING
    Public Shared Function GetRawInterferenceChecksForQuarter(ByVal mp As MonitoringPlan,
                                                              ByVal di As DIWrapper,
                                                              ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                              ByVal anyDateInQtr As DateTime) As List(Of IDailyQAData)
        Dim firstDateOfQuarter As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim lastDateOfQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

        'Check for a stack flow monitoring system.
        Dim hasNonFuelStackFlowMS As Boolean = False
        ' The flag chooses among the four outcomes below, together with whether interference-check
        ' PIDs exist.
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.FLOW, "NFS",
                                              firstDateOfQuarter, lastDateOfQuarter) Then
                hasNonFuelStackFlowMS = True
                Exit For
            End If
        Next

        'GETTING CID
        Dim allCalsCids() As String = GetCalsForQuarter_GetCIDs(mp, firstDateOfQuarter, lastDateOfQuarter)

        Dim cids As New List(Of String)
        ' Like the cal-check path, no CIDs in the plan returns an empty list before PIDs are
        ' examined.
        If allCalsCids Is Nothing OrElse allCalsCids.Length = 0 Then
            Return New List(Of IDailyQAData)
        End If

        For Each value As String In allCalsCids
            cids.Add(value)
        Next

        'BUILDING PIDs
        Dim allInterferenceCheckPIDs() As Integer = GetInterferenceCheckForQuarter_GetCalPIDs(mp, di, breezeConfig)

        Dim calPIDs As New List(Of Integer)
        ' Missing PIDs with a flow system is the only case that returns Nothing. Missing PIDs
        ' without one returns an empty list quietly. Configured PIDs without a flow system return
        ' an empty list with an info message. Only configured PIDs with a flow system reach the
        ' retrieval.
        If allInterferenceCheckPIDs Is Nothing AndAlso hasNonFuelStackFlowMS Then
            ' Log an error for the Interference Checks.
            MessageRaising.RaiseMessage(SeverityLevel.WARN, UserDisplayLevel.UserActionRequired, "BDI-0448",
                         "No interference checks are available in Cedar.")
            MessageRaising.RaiseMessage(SeverityLevel.WARN, "BDI-0449",
                         "A stack flow monitoring system is defined in the monitor plan, but 40CFR75 interference checks are not configured in Cedar.")
            Return Nothing
        ElseIf allInterferenceCheckPIDs Is Nothing AndAlso Not hasNonFuelStackFlowMS Then
            Return New List(Of IDailyQAData)
        ElseIf allInterferenceCheckPIDs IsNot Nothing AndAlso Not hasNonFuelStackFlowMS Then
            MessageRaising.RaiseMessage(SeverityLevel.INFO, "BDI-0450",
                         "No stack flow monitoring system is defined in the monitor plan, but 40CFR75 interference checks are configured in Cedar.")
            Return New List(Of IDailyQAData)
        End If
        ' Fill in the calPIDs.
        For Each calPID As Integer In allInterferenceCheckPIDs
            calPIDs.Add(calPID)
        Next

        'CALLING GetRawDailyQAByTimePIDCID
        Dim dailyQAData As List(Of IDailyQAData) = GetRawDailyQAByTimePIDCID(mp, di, breezeConfig, firstDateOfQuarter,
                                                                         lastDateOfQuarter, calPIDs, cids)

        Return dailyQAData

    End Function

#End Region

End Class
End Namespace
