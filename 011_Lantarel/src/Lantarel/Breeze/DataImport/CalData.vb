' Turns the DAHS calibration records for one quarter into daily test summary records.
' GetCalsForQuarterC4 fetches the records, repairs their injection end times and drops blanks and
' back-to-back duplicates. It then pairs each zero injection with the matching upscale or midscale
' injection that follows it, and passes each single record or pair to GetCalsForQuarter_CreateDTS.
' Every built summary goes through GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict, which
' keeps one summary per minute, CID and span scale in a sorted dictionary. The survivors are
' appended to the caller's list, where GetCalsForQuarter_VerifyOnlineStatus checks each cal's
' online flag against hourly unit op-time, and the counts gathered along the way become summary
' messages and the Boolean result.
Option Explicit On
Option Strict On

Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert
Imports ccb = Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports MonPlan = Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports breeze = Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData


#Region "DailyTestSummary for Quarter"

    ''' <summary>
    ''' Appends the quarter's daily cal summaries to calData. It returns False when setup data is
    ''' missing, or when any cal was rejected for an error or a missing CID; duplicates and
    ''' other-quarter cals raise messages but leave the result True. anyDateInQtr can be any moment
    ''' inside the quarter. rawHourlyData may be Nothing, and then the online/offline check is
    ''' skipped.
    ''' </summary>
    Public Shared Function GetCalsForQuarterC4(ByVal calData As IList(Of DailyTestSummaryData) _
        , ByVal mp As MonPlan.MonitoringPlan _
        , ByVal di As ccb.DIWrapper _
        , ByVal breezeConfig As BreezeHourlyConfigDictionary _
        , ByVal anyDateInQtr As Date _
        , ByVal rawHourlyData As DPADictionary _
        ) As Boolean

        Dim OK As Boolean = True

        ' The key starts with a yyyyMMddHHmm stamp, so enumerating Values later yields summaries
        ' in time order, and by CID within the same minute.
        Dim reportedDailyCals As New SortedDictionary(Of String, DailyTestSummaryData)

        Dim firstDateInQtr As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim lastDateTimeInQtr As Date = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

        ' The fetch window starts one hour before the quarter. Summaries from that window that
        ' fall outside the quarter come back with rejectedCalInOtherQuarter set and are counted as
        ' other-quarter.
        Dim begDate As Date = firstDateInQtr.AddHours(-1)
        Dim endDate As Date = lastDateTimeInQtr

        ' With no CIDs in the plan for the window there is nothing to report, which counts as
        ' success rather than an error.
        Dim cidList() As String = GetCalsForQuarter_GetCIDs(mp, begDate, endDate)
        If cidList Is Nothing OrElse cidList.Length = 0 Then
            Return True
        End If

        ' Only a Nothing result is treated as missing configuration; an empty array is not checked
        ' here and goes on to the query.
        Dim calPIDs() As Integer = GetCalsForQuarter_GetCalPIDs(mp, di, breezeConfig)
        If calPIDs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ReferenceStandard, "BDI-0288", "No daily cals are available in Cedar.")
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0289", "40CFR75 daily cals are not configured in Cedar.")
            Return False
        End If

        ' Per cal PID minute offsets, used below to fill in a missing injection end time.
        Dim injectionOffsetByCalPID As Dictionary(Of Integer, Integer) = GetInjectionOffsets(breezeConfig)

        ' The loop handles records in the order this query returns them. Both the duplicate test
        ' and the zero/upscale pairing only compare records that arrive next to each other.
        Dim calRecs As ICollection(Of ccb.CalRecord) = ccb.CalData.GetCalRecords(di.SelectedDahs_DataDBName, begDate, endDate, True, calPIDs, cidList, Nothing)
        If calRecs Is Nothing OrElse calRecs.Count = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0285", "No 40CFR75 daily cals found for quarter. (CIDs might be missing in database.)", _
                                        "DB=" + di.SelectedDahs_DataDBName)
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ReferenceStandard, "BDI-0286", "No 40CFR75 daily cals found in DAHS database.")
            Return False
        End If

        Dim activeDPAs As New DPADictionary
        Dim calsAdded As Integer = 0
        ' Passed to every GetCalsForQuarter_CreateDTS call and read only right after a call
        ' returns False.
        Dim rejectedCalInOtherQuarter As Boolean = False
        Dim calsRejectedCount_Errors As Integer = 0
        Dim calsRejectedCount_OtherQtr As Integer = 0
        Dim calsRejectedCount_Blanks As Integer = 0
        Dim calsRejectedCount_Duplicates As Integer = 0
        ' Holds the last record seen, whether it was kept or rejected, so a run of three identical
        ' records counts two duplicates.
        Dim prevRecord As ccb.CalRecord = Nothing
        ' Receives each built summary from GetCalsForQuarter_CreateDTS, and is reused after the
        ' loop to copy summaries into calData.
        Dim dts As DailyTestSummaryData = Nothing
        ' A zero injection waiting for its upscale or midscale partner; at most one is held at a
        ' time.
        Dim zeroCalRecord As ccb.CalRecord = Nothing
        For Each calRecord As ccb.CalRecord In calRecs
            ' CalRecord is a reference type, since it is compared with IsNot Nothing, so curRecord
            ' is the same object as calRecord. End-time fixes below also show through calRecord
            ' and any held zero. Setting curRecord to Nothing only marks the record as handled.
            Dim curRecord As ccb.CalRecord = calRecord
            ' 60 * 60 is measured in minutes here, so only an end more than 3600 minutes (60
            ' hours) after the start is discarded; a 90 minute injection is kept.
            If curRecord.InjEndTStamp.HasValue AndAlso DateDiff(DateInterval.Minute, curRecord.TStamp, curRecord.InjEndTStamp.Value) > 60 * 60 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0387", _
                            String.Format("Cal injection end time is implausible and will be ignored."), _
                            "CalTStamp=" & curRecord.TStamp.ToString, _
                            "InjEndTime=" & curRecord.InjEndTStamp.Value, _
                            "CalRecordID=" & curRecord.RecordID.ToString)
                curRecord.InjEndTStamp = Nothing
            End If
            ' A missing end time, or one just discarded, becomes the start plus the cal PID's
            ' offset. For example, a start of 08:15 with an offset of 12 gives 08:27. TryGetValue
            ' leaves offset at 0 when the PID has no entry, so the end then equals the start.
            If curRecord.InjEndTStamp Is Nothing Then
                Dim offset As Integer = 0
                injectionOffsetByCalPID.TryGetValue(curRecord.CalPID, offset)
                curRecord.InjEndTStamp = curRecord.TStamp.AddMinutes(offset)
            End If

            ' Blank CIDs are rejected before the duplicate test, and these records still become
            ' prevRecord.
            If String.IsNullOrEmpty(calRecord.CID) Then
                calsRejectedCount_Blanks += 1
                curRecord = Nothing
            ElseIf prevRecord IsNot Nothing AndAlso calRecord IsNot Nothing _
            AndAlso prevRecord.TStamp = calRecord.TStamp _
            AndAlso prevRecord.AffectedPID = calRecord.AffectedPID _
            AndAlso prevRecord.AnalyzerScale = calRecord.AnalyzerScale _
            AndAlso prevRecord.GasLevel = calRecord.GasLevel _
            AndAlso prevRecord.CID = calRecord.CID Then

                'Sometimes Cedar has duplicate daily cals.
                'This gets rid of them.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0346", "Found duplicate calibration records.", _
                                            "TStamp=" & calRecord.TStamp.ToString, _
                                            "CID=" & calRecord.CID, _
                                            "CalRecordID(reported)=" & prevRecord.RecordID.ToString, _
                                            "CalRecordID(ignored)=" & calRecord.RecordID.ToString)
                ' The first record of a run of identical records (same time, affected PID, scale,
                ' gas level and CID) is kept. Only a match with the immediate neighbour is caught,
                ' not a repeat further down the list.
                calsRejectedCount_Duplicates += 1
                curRecord = Nothing
            End If

            If curRecord IsNot Nothing Then
                ' Zero gas is held rather than reported at once, so it can be merged with the next
                ' matching upscale or midscale injection into one summary.
                If calRecord.GasLevel = CalGasLevel.ReferenceZero Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' CALIBRATION (ZERO GAS) RECORD
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If zeroCalRecord IsNot Nothing Then
                        'Create the record for the prev cal (with no Up Scale injection).
                        If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr _
                        , activeDPAs, zeroCalRecord, Nothing, dts, rejectedCalInOtherQuarter) Then
                            GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reportedDailyCals, dts, calsAdded, calsRejectedCount_Duplicates)
                        Else
                            ' On failure, rejectedCalInOtherQuarter tells an out-of-quarter cal apart from a
                            ' real error. Only errors make the result False.
                            If rejectedCalInOtherQuarter Then
                                calsRejectedCount_OtherQtr += 1
                            Else
                                calsRejectedCount_Errors += 1
                            End If
                        End If
                        zeroCalRecord = Nothing
                    End If
                    ' Hold on to the zero injection to pair with an upscale injection.
                    zeroCalRecord = calRecord
                    ' Clearing curRecord keeps the pairing block below from pairing the held zero
                    ' with itself.
                    curRecord = Nothing

                ElseIf calRecord.GasLevel = CalGasLevel.ReferenceUpscale OrElse calRecord.GasLevel = CalGasLevel.ReferenceMidscale Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' CALIBRATION UP-SCALE/MID-SCALE INJECTION
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    ' We have a Zero injection stashed but the Upscale doesn't match. 
                    If zeroCalRecord IsNot Nothing Then
                        ' A held zero matches only when affected PID, CID, start time and analyzer
                        ' scale are all equal; gas level is not compared.
                        If zeroCalRecord.AffectedPID <> calRecord.AffectedPID _
                        OrElse zeroCalRecord.CID <> calRecord.CID _
                        OrElse zeroCalRecord.TStamp <> calRecord.TStamp _
                        OrElse zeroCalRecord.AnalyzerScale <> calRecord.AnalyzerScale _
                        Then
                            ' So this Zero was the last of a pair but none of its Upscale got collected.  Create a record for the Zero alone.
                            If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr _
                            , activeDPAs, zeroCalRecord, Nothing, dts, rejectedCalInOtherQuarter) Then
                                GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reportedDailyCals, dts, calsAdded, calsRejectedCount_Duplicates)

                            Else
                                If rejectedCalInOtherQuarter Then
                                    calsRejectedCount_OtherQtr += 1
                                Else
                                    calsRejectedCount_Errors += 1
                                End If
                            End If
                            ' Cleared so the upscale or midscale record is then reported alone by
                            ' the next block.
                            zeroCalRecord = Nothing
                        End If
                    End If

                    'If zero was not held, create record for injection without Zero
                    If zeroCalRecord Is Nothing Then
                        ' Reached both when no zero was held and when the held zero has just been
                        ' reported alone for not matching.
                        If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr _
                        , activeDPAs, Nothing, curRecord, dts, rejectedCalInOtherQuarter) Then
                            GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reportedDailyCals, dts, calsAdded, calsRejectedCount_Duplicates)
                        Else
                            If rejectedCalInOtherQuarter Then
                                calsRejectedCount_OtherQtr += 1
                            Else
                                calsRejectedCount_Errors += 1
                            End If
                        End If
                        ' Cleared so the pairing block below does nothing for this record.
                        curRecord = Nothing
                    End If

                End If

                ' curRecord is still set here in two cases: a held zero matched this upscale or
                ' midscale record, or a record of another gas level arrived while a zero was held.
                ' A record of another gas level with no zero held produces no summary.
                If zeroCalRecord IsNot Nothing AndAlso curRecord IsNot Nothing Then
                    If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr _
                    , activeDPAs, zeroCalRecord, curRecord, dts, rejectedCalInOtherQuarter) Then
                        GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reportedDailyCals, dts, calsAdded, calsRejectedCount_Duplicates)
                    Else
                        If rejectedCalInOtherQuarter Then
                            calsRejectedCount_OtherQtr += 1
                        Else
                            calsRejectedCount_Errors += 1
                        End If
                    End If
                    ' Both are cleared so the pair is not reported again.
                    zeroCalRecord = Nothing
                    curRecord = Nothing
                End If
            End If
            prevRecord = calRecord
        Next
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' DONE LOADING CAL RECORDS
        ''''''''''''''''''''''''''''''''''''''''''''''''''''

        If zeroCalRecord IsNot Nothing Then
            'Create the record for the prev cal (with no Up Scale injection).
            If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr _
            , activeDPAs, zeroCalRecord, Nothing, dts, rejectedCalInOtherQuarter) Then
                ' A zero still held when the records run out never met a partner, so it is
                ' reported alone.
                GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reportedDailyCals, dts, calsAdded, calsRejectedCount_Duplicates)
            Else
                If rejectedCalInOtherQuarter Then
                    calsRejectedCount_OtherQtr += 1
                Else
                    calsRejectedCount_Errors += 1
                End If
            End If
            zeroCalRecord = Nothing
        End If
        ' calData is not cleared first, so items already in the list stay and take part in the
        ' online check and the incomplete count below.
        For Each dts In reportedDailyCals.Values
            calData.Add(dts)
        Next

        ' Verify that we are reporting only cals as online.
        Dim calsRemoved As Integer = 0
        ' Without op-time data, calsRemoved stays 0 and no cal is dropped or re-flagged.
        If rawHourlyData IsNot Nothing Then
            GetCalsForQuarter_VerifyOnlineStatus(calData, mp, rawHourlyData, calsRemoved)
        End If

        ' Records for offline QA activities are purposefully made incomplete.  Count.
        Dim countIncompleteCals As Integer = 0
        ' Counts over the whole list, including any items calData held before this call.
        For Each item As XmlEmissions.DailyTestSummaryData In calData
            If item.TestResultCode = TestResultCodeType.NotComplete Then
                countIncompleteCals += 1
            End If
        Next
        ' The reported total is net of offline removals; for example, 40 unique summaries with 3
        ' removed as offline gives "37 cal records added."
        If countIncompleteCals = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, UserDisplayLevel.ReferenceStandard, "BDI-0259" _
                                       , String.Format("{0} cal records added.", calsAdded - calsRemoved) _
                                       , "DailyTestSummaryData records")
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Information, UserDisplayLevel.ReferenceStandard, "BDI-0280" _
                                       , String.Format("{0} cal records added. Found {1} records for incomplete cals.", calsAdded - calsRemoved, countIncompleteCals) _
                                       , "DailyTestSummaryData records")
        End If
        ' Only error and blank-CID rejections clear OK. Other-quarter and duplicate rejections
        ' produce messages only.
        If calsRejectedCount_OtherQtr > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, UserDisplayLevel.ReferenceStandard, "BDI-0533" _
                                       , String.Format("{0} cal records rejected that ended in another quarter.", calsRejectedCount_OtherQtr) _
                                       , "DailyTestSummaryData records")
        End If
        If calsRejectedCount_Errors > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ReferenceStandard, "BDI-0260" _
                                       , String.Format("{0} cal records rejected due to errors.", calsRejectedCount_Errors) _
                                       , "DailyTestSummaryData records")
            OK = False
        End If
        If calsRejectedCount_Blanks > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ReferenceStandard, "BDI-0261" _
                                       , String.Format("{0} cal records rejected due to missing CID.", calsRejectedCount_Blanks) _
                                       , "Cedar cal records")
            OK = False
        End If
        If calsRejectedCount_Duplicates > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ReferenceStandard, "BDI-0324" _
                                       , String.Format("Found {0} duplicate calibration records.", calsRejectedCount_Duplicates) _
                                       , "Cedar cal records")
        End If
        Return OK

    End Function

    ''' <summary>
    ''' Adds newDTS under a key built from its minute, CID and span scale code, so cals at the same
    ''' minute and CID but on different span scales both stay. When the key is already taken, the
    ''' summary with the later CedarCalDahsTimestamp_ wins and the loser is counted in
    ''' duplicateCalCount. addedCount therefore counts distinct keys, because a replacement
    ''' subtracts one and adds one back.
    ''' </summary>
    Private Shared Sub GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(ByVal dtsRecords As SortedDictionary(Of String, DailyTestSummaryData) _
            , ByVal newDTS As DailyTestSummaryData, ByRef addedCount As Integer, ByRef duplicateCalCount As Integer)

        ' The key has minute precision, so two cals a few seconds apart within the same minute
        ' share a key.
        Dim newDTSKey As String = String.Format("{0:yyyyMMddHHmm}-{1}-{2}", newDTS.DateHourMinute_, newDTS.CID_, newDTS.SpanScaleCode)
        Dim existingDTS As DailyTestSummaryData = Nothing
        If Not dtsRecords.ContainsKey(newDTSKey) Then
            ' This DTS is not already in dictionary 
            dtsRecords.Add(newDTSKey, newDTS)
            addedCount += 1
        Else
            ' This DTS is already in dictionary 
            ' We keep either the new one or the old one with the newer timestamp
            existingDTS = dtsRecords.Item(newDTSKey)
            ' On equal timestamps the newer arrival replaces the stored one.
            If newDTS.CedarCalDahsTimestamp_ >= existingDTS.CedarCalDahsTimestamp_ Then
                ' Keep the newer cal record

                dtsRecords.Remove(newDTSKey)
                addedCount -= 1
                ' The replaced summary counts once per measured value it holds: a zero and upscale
                ' pair adds 2 and a lone injection adds 1. A summary without calibration data adds
                ' 1, and one with calibration data but neither value adds 0.
                If existingDTS.DailyCalibrationData_ IsNot Nothing Then
                    If existingDTS.DailyCalibrationData_.ZeroMeasuredValue_.HasValue Then duplicateCalCount += 1
                    If existingDTS.DailyCalibrationData_.UpscaleMeasuredValue_.HasValue Then duplicateCalCount += 1
                Else
                    duplicateCalCount += 1
                End If

                dtsRecords.Add(newDTSKey, newDTS)
                addedCount += 1

                Dim calType As String = "Found duplicate daily calibration records."
                ' TestTypeCode Item2 summaries are reported with the interference check wording;
                ' all other summaries use the calibration wording.
                If (newDTS.TestTypeCode = TestTypeCodeType.Item2) Then
                    calType = "Found duplicate daily interference check records."
                End If
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0362", calType _
                                           , "TStamp=" & existingDTS.DateHourMinute_.ToString _
                                           , "CID=" & existingDTS.CID_ _
                                           , "CalRecordIDs(reported)=" & newDTS.CedarCalRecordIDs_ _
                                           , "CalRecordIDs(ignored)=" & existingDTS.CedarCalRecordIDs_)
            Else
                ' Ignore the new cal record in favor of existing one (with later timestamp)

                If newDTS.DailyCalibrationData_ IsNot Nothing Then
                    ' The same counting as above, applied to the discarded newDTS.
                    If newDTS.DailyCalibrationData_.ZeroMeasuredValue_.HasValue Then duplicateCalCount += 1
                    If newDTS.DailyCalibrationData_.UpscaleMeasuredValue_.HasValue Then duplicateCalCount += 1
                Else
                    duplicateCalCount += 1
                End If

                Dim calType As String = "Found duplicate daily calibration records."
                If (newDTS.TestTypeCode = TestTypeCodeType.Item2) Then
                    calType = "Found duplicate daily interference check records."
                End If
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0363", calType _
                                           , "TStamp=" & existingDTS.DateHourMinute_.ToString _
                                           , "CID=" & existingDTS.CID_ _
                                           , "CalRecordIDs(reported)=" & existingDTS.CedarCalRecordIDs_ _
                                           , "CalRecordIDs(ignored)=" & newDTS.CedarCalRecordIDs_)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks each daily cal summary against its unit's hourly Unit_Time value at the cal's minute.
    ''' It removes cals the plan should not report and flips online flags that contradict a zero
    ''' op-time. calsRemoved receives the number of items removed. Returns False only when
    ''' rawHourlyData is Nothing; a missing op-time series for a unit raises a message but the
    ''' result stays True.
    ''' </summary>
    Private Shared Function GetCalsForQuarter_VerifyOnlineStatus(ByVal calData As IList(Of DailyTestSummaryData) _
        , ByVal mp As MonPlan.MonitoringPlan _
        , ByVal rawHourlyData As DPADictionary, ByRef calsRemoved As Integer) As Boolean

        Dim ok As Boolean = True

        If rawHourlyData Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Technical, "BDI-0347", "Can't find op-time data. Can't compare cal online/offline status to unit op-time.")
            Return False
        End If

        Dim dpaKey As String = Nothing
        ' Cached between iterations and looked up again only when the unit key changes, so a list
        ' grouped by unit needs one lookup per unit.
        Dim dpaNumeric As IDPANumeric = Nothing
        ' Removals are collected here and done after the loop, because calData is being
        ' enumerated.
        Dim calsWhileOffline As New List(Of DailyTestSummaryData)

        Dim calsRemovedCount_Offline As Integer = 0
        Dim calsMarkedOfflineCount_UnitTime1 As Integer = 0
        Dim calsMarkedOnlineCount_UnitTime0 As Integer = 0

        ' Verify that the cal's online/offline flag matches the op time.
        For Each testSumData As DailyTestSummaryData In calData
            dpaKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, testSumData.UnitStackPipeID_, BreezeHourlyParameterEnum.Unit_Time, Nothing)
            If dpaNumeric Is Nothing OrElse dpaNumeric.Key <> dpaKey Then
                ' When no series exists, dpaNumeric stays Nothing, so the lookup and its message
                ' repeat for every later cal of that unit.
                dpaNumeric = TryCast(rawHourlyData.ItemOrNothing(dpaKey), IDPANumeric)
                If dpaNumeric Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Technical, "BDI-0348", "Can't compare cal online/offline status to unit op-time. Can't find unit op-time.", "Key=" & dpaKey)
                End If
            End If
            ' Only TestTypeCode Item0 summaries are checked; all others pass through unchanged.
            If dpaNumeric IsNot Nothing AndAlso dpaNumeric.Key = dpaKey AndAlso testSumData.TestTypeCode = TestTypeCodeType.Item0 Then
                Dim unitTime As TermiteDecimal = dpaNumeric.GetValue_Decimal(testSumData.DateHourMinute_)
                ' Only exact values of 0 and 1 get special handling. A fractional or missing op-time
                ' falls to Case Else and the cal's own flag is trusted.
                Select Case If(unitTime.HasValue, unitTime.GetValueOrDefault, Decimal.MinusOne)
                    ' At op-time 0, if the plan does not report offline cals, the cal is dropped
                    ' whatever its flag; otherwise an online flag is flipped to offline.
                    Case 0D
                        ' The unit wasn't running during this hour.
                        If Not mp.ReportsOfflineCals_ Then
                            'Eliminate this record because the unit was offline.
                            calsWhileOffline.Add(testSumData)
                            calsRemovedCount_Offline += 1
                        ElseIf testSumData.DailyCalibrationData_.IsOnlineCal_ Then
                            'Change the online/offline setting to offline.
                            testSumData.DailyCalibrationData_.IsOnlineCal_ = False
                            calsMarkedOnlineCount_UnitTime0 += 1
                        End If

                    ' At op-time 1, an offline flag is kept and counted, and the cal is dropped
                    ' when the plan does not report offline cals.
                    Case 1D
                        'The unit was on-line the entire time.
                        If Not testSumData.DailyCalibrationData_.IsOnlineCal_ Then
                            calsMarkedOfflineCount_UnitTime1 += 1
                            If Not mp.ReportsOfflineCals_ Then
                                calsWhileOffline.Add(testSumData)
                                calsRemovedCount_Offline += 1
                            End If
                        End If

                    ' For example, an op-time of 0.50 lands here. With ReportsOfflineCals_ False,
                    ' an offline-flagged cal is removed and an online one is kept.
                    Case Else
                        If Not mp.ReportsOfflineCals_ AndAlso Not testSumData.DailyCalibrationData_.IsOnlineCal_ Then
                            calsWhileOffline.Add(testSumData)
                            calsRemovedCount_Offline += 1
                        End If
                End Select
            End If
        Next

        For Each item As DailyTestSummaryData In calsWhileOffline
            calData.Remove(item)
        Next
        ' This always equals calsRemovedCount_Offline, because every removal adds to both.
        calsRemoved = calsWhileOffline.Count
        If calsRemovedCount_Offline > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, UserDisplayLevel.Technical, "BDI-0349" _
                 , String.Format("{0} daily cal records correspond to hours when the unit was offline. These cals will not be reported.", calsRemovedCount_Offline) _
                 , "DailyTestSummaryData records")
        End If
        If calsMarkedOfflineCount_UnitTime1 > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, UserDisplayLevel.Technical, "BDI-0350" _
                 , String.Format("{0} daily cal records are marked as offline, but the unit op-time is 1.00. These cals will still be treated as offline cals.", calsMarkedOfflineCount_UnitTime1) _
                 , "DailyTestSummaryData records")
        End If
        If calsMarkedOnlineCount_UnitTime0 > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Technical, "BDI-0351" _
                                            , String.Format("{0} daily cal records are marked as online, but the unit op-time is 0.00. These cals will be treated as *offline* cals.", calsMarkedOnlineCount_UnitTime0) _
                                            , "DailyTestSummaryData records")
        End If
        Return ok

    End Function

#End Region

End Class
End Namespace
