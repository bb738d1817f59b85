' Retrieves daily QA test records for a span of time, gives each one a parameter name and
' component type taken from the monitoring plan, and turns the ones that qualify into daily test
' summary records for a quarter. GetCalsForQuarterC5 is the quarter-level entry point. It checks
' its arguments, gets the quarter's component IDs and raw records, and decides whether each test
' counts as online or offline from unit operating time. It then looks up the spans that apply,
' using a cache keyed by PID and CID, and fills DailyTestSummaryData through
' PopulateDailyTestSummary. GetRawDailyQAByTimePIDCID builds raw records from di, fills in missing
' injection end times from configured offsets, and drops records whose summary time falls outside
' the range. SaveDailyQATest and DeleteDailyQATestInjection hand a record's underlying data back
' to di.
Option Strict On
Option Explicit On

Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.CedarAxBridge.DailyQARecordWrapper
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

#Region " Constants and Members Related to Cal Retrieval "

   ''' <summary>
   ''' Returns Nothing when di yields Nothing, and an empty list when it yields no records.
   ''' Otherwise it returns wrapped records whose SummaryTime lies within startTime to endTime, both
   ''' ends inclusive. The query starts one hour before startTime, so a record tested just before
   ''' the range is still fetched; the final filter then keeps it only if its SummaryTime lands
   ''' inside the range.
   ''' </summary>
   Private Shared Function GetRawDailyQAByTimePIDCID(ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal breezeConfig As BreezeHourlyConfigDictionary, ByVal startTime As Date, ByVal endTime As Date, ByVal pids As List(Of Integer), ByVal cids As List(Of String)) As List(Of IDailyQAData)
      Dim result As New List(Of IDailyQAData)

      'Get the daily QA records for the beginning of the quarter and the end of the quarter.
      Dim qaData As List(Of Lantarel.Common.CedarAxBridge.DailyQARecordWrapper) = di.GetDailyQATestsForBreeze(startTime.AddHours(-1), endTime, pids, cids)
      If qaData Is Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Warn, "BDI-0451", "Empty return of DI wrapper call for daily QA data.")
         Return Nothing
      End If
      If qaData.Count = 0 Then
         Return result
      End If
      ' Maps a test PID to a number of minutes. It is used below only for records that lack an
      ' injection end time, and a PID missing from the map gives an offset of 0.
      Dim injOffsets As Dictionary(Of Integer, Integer) = GetInjectionOffsets(breezeConfig)

      'Convert the raw data into a raw CEDRI data format indexed by time, PID, CID
      Dim calDataMap As New Dictionary(Of Integer, String)
      ' calDataMap caches the Utils_GetEDRUnitIDForCedarUnit result for each PID. rawCalDataMap
      ' and calTypeMap cache the parameter name and component type for each PID/CID key, so the
      ' plan lookup and name building run once per pair, not once per record.
      Dim rawCalDataMap As New Dictionary(Of String, String)
      Dim calTypeMap As New Dictionary(Of String, Nullable(Of ComponentTypeCodeType))

      For Each dailyQARecord As DailyQARecordWrapper In qaData
         Dim usp As String = ""
         Dim paramName As String = ""
         Dim calType As Nullable(Of ComponentTypeCodeType) = Nothing
         ' For example, PID 12 and CID "A01" give the key "PID:12-CID:A01".
         Dim key As String = String.Format("PID:{0}-CID:{1}", dailyQARecord.AffectedPID, dailyQARecord.CID)

         If Not calDataMap.ContainsKey(dailyQARecord.AffectedPID) Then
            usp = di.Utils_GetEDRUnitIDForCedarUnit(dailyQARecord.AffectedPID)
            calDataMap.Add(dailyQARecord.AffectedPID, usp)
         Else
            usp = calDataMap.Item(dailyQARecord.AffectedPID)
         End If

         If (Not rawCalDataMap.ContainsKey(key)) Then
            'Find the component type of the CID given the MP and paramname to match to that elsewhere.
            Dim monitoredStack As IUnitStackPipe = mp.FindUnitStackPipe_(usp)
            Dim component As ComponentData = Nothing
            ' If the plan has no matching unit, component stays Nothing and the name falls back to
            ' di.Param_Name below.
            If monitoredStack IsNot Nothing Then
               'How to find the paramname given the CID?  We get it by finding the component type corresponding to the CID.
               component = monitoredStack.FindComponent_(dailyQARecord.CID)
            End If
            'If we find the component type, we turn the CID into a composite parameter name described above.
            If component IsNot Nothing Then
               ' Known component types get a fixed name and set calType. Any other type, or a
               ' missing component, takes its name from di.Param_Name and leaves calType Nothing.
               Select Case component.ComponentTypeCode
                  Case ComponentTypeCodeType.NOx
                     paramName = "NOx ppm"
                     calType = component.ComponentTypeCode
                  Case ComponentTypeCodeType.O2
                     paramName = "O2 %"
                     calType = component.ComponentTypeCode
                     ' A Dry basis gives "O2 % Dry" and a Wet basis gives "O2 % Wet"; NA or any
                     ' other basis leaves "O2 %".
                     If component.BasisCode <> BasisCodeType.NA_ Then
                        Select Case component.BasisCode
                           Case BasisCodeType.Dry
                              paramName &= " Dry"
                           Case BasisCodeType.Wet
                              paramName &= " Wet"
                        End Select
                     End If
                  Case ComponentTypeCodeType.SO2
                     paramName = "SO2 ppm"
                     calType = component.ComponentTypeCode
                  Case ComponentTypeCodeType.CO2
                     paramName = "CO2 %"
                     calType = component.ComponentTypeCode
                  Case ComponentTypeCodeType.PM
                     paramName = "PM mgscm"
                     calType = component.ComponentTypeCode
                  Case ComponentTypeCodeType.DP
                     ' The doubled quote puts a literal quote in the name, giving DeltaP "H2O.
                     paramName = "DeltaP ""H2O"
                     calType = component.ComponentTypeCode
                  Case ComponentTypeCodeType.FLOW
                     paramName = "Stack Flow"
                     calType = component.ComponentTypeCode
                     ' Every flow span in effect at TestTime appends its unit. Two spans give e.g.
                     ' "Stack Flow scfh kscfh", no spans leave "Stack Flow", and an unlisted unit
                     ' code appends nothing.
                     Dim ftSpans As List(Of MonitoringSpanData) = monitoredStack.FindSpans_(SpanComponentTypeCodeType.FLOW, dailyQARecord.TestTime.GetValueOrDefault())
                     ' monitoredStack is not Nothing here, because component could only be found
                     ' through it.
                     If ftSpans IsNot Nothing Then
                        For Each ftSpan As MonitoringSpanData In ftSpans
                           Select Case ftSpan.SpanUnitsOfMeasureCode
                              ' The doubled quote appends a space and "H2O with a literal quote.
                              Case SpanUnitsOfMeasureCodeType.Delta_P_in_H2O : paramName &= " ""H2O"
                              Case SpanUnitsOfMeasureCodeType.acfh : paramName &= " acfh"
                              Case SpanUnitsOfMeasureCodeType.acfm : paramName &= " acfm"
                              Case SpanUnitsOfMeasureCodeType.afpm : paramName &= " afpm"
                              Case SpanUnitsOfMeasureCodeType.afsec : paramName &= " afsec"
                              Case SpanUnitsOfMeasureCodeType.amsec : paramName &= " amsec"
                              Case SpanUnitsOfMeasureCodeType.kacfh : paramName &= " kacfh"
                              Case SpanUnitsOfMeasureCodeType.kacfm : paramName &= " kacfm"
                              Case SpanUnitsOfMeasureCodeType.kafpm : paramName &= " kafpm"
                              Case SpanUnitsOfMeasureCodeType.kscfh : paramName &= " kscfh"
                              Case SpanUnitsOfMeasureCodeType.kscfm : paramName &= " kscfm"
                              Case SpanUnitsOfMeasureCodeType.ksfpm : paramName &= " ksfpm"
                              Case SpanUnitsOfMeasureCodeType.macfh : paramName &= " macfh"
                              Case SpanUnitsOfMeasureCodeType.mscfh : paramName &= " mscfh"
                              Case SpanUnitsOfMeasureCodeType.scfh : paramName &= " scfh"
                              Case SpanUnitsOfMeasureCodeType.scfm : paramName &= " scfm"
                              Case SpanUnitsOfMeasureCodeType.sfpm : paramName &= " sfpm"
                              Case SpanUnitsOfMeasureCodeType.smsec : paramName &= " smsec"
                           End Select
                        Next
                     End If
                  Case Else
                     paramName = di.Param_Name(dailyQARecord.AffectedPID)
                     calType = Nothing
               End Select
            Else
               paramName = di.Param_Name(dailyQARecord.AffectedPID)
               calType = Nothing
            End If
            rawCalDataMap.Add(key, paramName)
            calTypeMap.Add(key, calType)
         Else
            paramName = rawCalDataMap.Item(key)
            calType = calTypeMap.Item(key)
         End If

         'Do we need to use our Injection Offset Dictionary here?  It depends on if the injection end time is null.
         Select Case dailyQARecord.TestType
            ' A missing injection end time becomes TestTime plus the offset for that injection's
            ' test PID. For example, TestTime 08:00 with an offset of 15 gives 08:15, and a PID
            ' not in the map gives 08:00. A missing TestTime uses the default Date value. Existing
            ' end times are left as they are, and the record is changed in place.
            Case DailyQATestScaleEnum.Linearity, DailyQATestScaleEnum.Calibration, DailyQATestScaleEnum.SystemIntegrity, DailyQATestScaleEnum.ThreePoint
               Dim offsetMinutes As Integer = 0
               If (dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.StartLevel) Is Nothing) Then
                  injOffsets.TryGetValue(dailyQARecord.Injection_TestPID(InjectionLevelEnum.StartLevel), offsetMinutes)
                  dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.StartLevel) = dailyQARecord.TestTime.GetValueOrDefault.AddMinutes(offsetMinutes)
               End If

               offsetMinutes = 0
               If (dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.UpperLevel) Is Nothing) Then
                  injOffsets.TryGetValue(dailyQARecord.Injection_TestPID(InjectionLevelEnum.UpperLevel), offsetMinutes)
                  dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.UpperLevel) = dailyQARecord.TestTime.GetValueOrDefault.AddMinutes(offsetMinutes)
               End If
            ' Fills the start and upper levels the same way as the group above.
            Case DailyQATestScaleEnum.RataSingleLevel
               Dim offsetMinutes As Integer = 0
               If (dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.StartLevel) Is Nothing) Then
                  injOffsets.TryGetValue(dailyQARecord.Injection_TestPID(InjectionLevelEnum.StartLevel), offsetMinutes)
                  dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.StartLevel) = dailyQARecord.TestTime.GetValueOrDefault.AddMinutes(offsetMinutes)
               End If

               offsetMinutes = 0
               If (dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.UpperLevel) Is Nothing) Then
                  injOffsets.TryGetValue(dailyQARecord.Injection_TestPID(InjectionLevelEnum.UpperLevel), offsetMinutes)
                  dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.UpperLevel) = dailyQARecord.TestTime.GetValueOrDefault.AddMinutes(offsetMinutes)
               End If
            ' Only the NA level is filled for this test type.
            Case DailyQATestScaleEnum.ThreePointLowScale
               Dim offsetMinutes As Integer = 0
               If (dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.NA) Is Nothing) Then
                  injOffsets.TryGetValue(dailyQARecord.Injection_TestPID(InjectionLevelEnum.NA), offsetMinutes)
                  dailyQARecord.Injection_EndTStamp(InjectionLevelEnum.NA) = dailyQARecord.TestTime.GetValueOrDefault.AddMinutes(offsetMinutes)
               End If
         End Select

         Dim injData As New RawDIWrapperDailyQAData(usp, paramName, calType, dailyQARecord)
         ' Records outside the range are not returned; each one raises an info message carrying
         ' its CID and summary time.
         If ((injData.SummaryTime >= startTime) AndAlso (injData.SummaryTime <= endTime)) Then
            result.Add(injData)
         Else
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BDI-0536", "Daily QA record ended in the next quarter and will not be reported.", "CID=" & injData.CID, "InjTime=" & injData.SummaryTime.ToString)
         End If
      Next

      Return result
   End Function


   ''' <summary>
   ''' Returns False when di is Nothing; otherwise returns what di.SaveDailyQA reports for the
   ''' wrapped record data. A Nothing test throws when mRecordData is read.
   ''' </summary>
   Public Shared Function SaveDailyQATest(ByVal test As RawDIWrapperDailyQAData, ByVal di As DIWrapper) As Boolean
      If di Is Nothing Then
         Return False
      End If

      Return di.SaveDailyQA(test.mRecordData)
   End Function

   ''' <summary>
   ''' Maps Zero to StartLevel, Upscale to UpperLevel and NA to NA before calling di. Any other
   ''' level returns False without touching di.
   ''' </summary>
   Public Shared Function DeleteDailyQATestInjection(ByVal test As RawDIWrapperDailyQAData, ByVal injLvl As IDailyQAData.InjectionLevelEnum, ByVal di As DIWrapper) As Boolean
      If di Is Nothing Then
         Return False
      End If

      Dim diInjLvl As Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum
      Select Case injLvl
         Case IDailyQAData.InjectionLevelEnum.Zero
            diInjLvl = Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.StartLevel
         Case IDailyQAData.InjectionLevelEnum.Upscale
            diInjLvl = Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.UpperLevel
         Case IDailyQAData.InjectionLevelEnum.NA
            diInjLvl = Lantarel.Common.CedarAxBridge.DailyQARecordWrapper.InjectionLevelEnum.NA
         Case Else
            Return False
      End Select

      Return di.DeleteDailyQAInjection(test.mRecordData, diInjLvl)
   End Function

   ''' <summary>
   ''' Appends summary records to calData without clearing it first. It returns False for missing
   ''' arguments or when there is no raw data, and True early when the quarter has no CIDs.
   ''' Otherwise retVal starts True, is ANDed with every PopulateDailyTestSummary result, and is set
   ''' False if any record lacks a CID or fails.
   ''' </summary>
   Public Shared Function GetCalsForQuarterC5(ByVal calData As IList(Of DailyTestSummaryData), ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal breezeConfig As BreezeHourlyConfigDictionary, ByVal anyDateInQtr As Date, ByVal rawHourlyData As DPADictionary) As Boolean
      Dim retVal As Boolean = True

      If calData Is Nothing OrElse mp Is Nothing OrElse di Is Nothing OrElse breezeConfig Is Nothing OrElse rawHourlyData Is Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0455", "Missing arguments for retrieving calibration data.")
         Return False
      End If

      ' anyDateInQtr only picks the quarter; the range runs from the quarter's first date to its
      ' last date-time.
      Dim qtrStart As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
      Dim qtrEnd As Date = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)
      Dim specifiedCIDs() As String = GetCalsForQuarter_GetCIDs(mp, qtrStart, qtrEnd)

      If specifiedCIDs Is Nothing OrElse specifiedCIDs.Length = 0 Then
         Return True 'No data to gather.
      End If

      Dim rawInjectionData As List(Of IDailyQAData) = GetRawCalChecksForQuarter(mp, di, breezeConfig, anyDateInQtr)

      If rawInjectionData Is Nothing OrElse rawInjectionData.Count = 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Warn, "BDI-0456", "No 40CFR75 cals found for quarter.  (CIDs might be missing in databases.)")
         MessageRaising.RaiseMessage(SeverityLevel.Warn, UserDisplayLevel.Normal, "BDI-0457", "No 40CFR75 daily cals found in DAHS database.")
         Return False
      End If

      ' These counters only feed the messages at the end; of them, only noCidCount and errorCount
      ' change the return value.
      Dim onlineCount As Integer = 0
      Dim offlineCount As Integer = 0
      Dim noCidCount As Integer = 0
      Dim incompleteCount As Integer = 0
      Dim notReportedCount As Integer = 0
      Dim errorCount As Integer = 0

      Dim reportOffline As Boolean = mp.ReportsOfflineCals_

      'Retrieve unit online data in advance quickly for speed.
      Dim unitOpTimes As New Dictionary(Of String, IDPANumeric)

      'Retrieve lists of monitoring spans applicable.
      Dim monitoringSpans As New Dictionary(Of String, List(Of MonitoringSpanData))

      For Each rawTest As IDailyQAData In rawInjectionData

         ' A Nothing record, or one with no component type, is counted as missing a CID, which
         ' later makes the result False.
         If rawTest Is Nothing Then
            noCidCount += 1
            Continue For
         End If

         If rawTest.ComponentType Is Nothing Then
            noCidCount += 1
            Continue For
         End If

         'Don't report as online if not online
         Dim unitOpTime As IDPANumeric = Nothing
         Dim unitOpTimeAtTestTime As Nullable(Of Decimal) = Nothing
         ' Caches each USPID's op-time series, including Nothing, so the lookup and its warning
         ' happen once per unit.
         If unitOpTimes.ContainsKey(rawTest.USPID) Then
            unitOpTime = unitOpTimes.Item(rawTest.USPID)
         Else
            unitOpTime = TryCast(rawHourlyData.ItemOrNothing(HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, rawTest.USPID, BreezeHourlyParameterEnum.Unit_Time, Nothing)), IDPANumeric)
            unitOpTimes.Add(rawTest.USPID, unitOpTime)
            If unitOpTime Is Nothing Then
               MessageRaising.RaiseMessage(SeverityLevel.Warn, UserDisplayLevel.Technical, "BDI-0458", "Can't compare cal online/offline status to unit op-time.  Can't find unit op-time.", "USPID=" & rawTest.USPID)
            End If
         End If
         ' Op-time is read only when RecordTime lies within the series' own dates. Otherwise
         ' unitOpTimeAtTestTime stays Nothing and the test keeps its own online/offline flag.
         If unitOpTime IsNot Nothing AndAlso rawTest.RecordTime >= unitOpTime.BeginDate AndAlso rawTest.RecordTime <= unitOpTime.EndDate Then
            ' A series value without a value leaves unitOpTimeAtTestTime Nothing, the same as an
            ' out-of-range time.
            Dim thisValue As Common.General.TermiteDecimal = unitOpTime.GetValue_Decimal(rawTest.RecordTime)
            If thisValue.HasValue Then
               unitOpTimeAtTestTime = thisValue.GetValueOrDefault
            End If
         End If

         ' A test flagged online but with zero op-time at RecordTime is switched to offline and
         ' counted in both notReportedCount and offlineCount. For example, op-time 0.5 keeps it
         ' online and 0 flips it; an unknown op-time keeps it online. Offline tests are reported
         ' only when the plan reports offline cals.
         Dim reportTheCal As Boolean = True
         If (Not rawTest.IsTestOffline) Then
            If (unitOpTimeAtTestTime IsNot Nothing) AndAlso (unitOpTimeAtTestTime.GetValueOrDefault = 0D) Then
               rawTest.IsTestOffline = True
               notReportedCount += 1
               offlineCount += 1
               reportTheCal = reportOffline
            Else
               onlineCount += 1
            End If
         Else
            offlineCount += 1
            reportTheCal = reportOffline
         End If

         If (Not reportTheCal) Then
            Continue For
         End If

         Dim currentMonSpans As List(Of MonitoringSpanData) = Nothing
         ' The span cache uses the same PID/CID key pattern as the raw retrieval.
         Dim masKey As String = String.Format("PID:{0}-CID:{1}", rawTest.AffectedPID, rawTest.CID)
         If monitoringSpans.ContainsKey(masKey) Then
            currentMonSpans = monitoringSpans.Item(masKey)
            Dim refreshList As Boolean = False
            ' A cached list is reused only if every span in it covers RecordTime: each must begin
            ' at or before RecordTime and either be open-ended or end within the hour before it.
            ' For example, a span ending at 10:00 covers 10:45 but not 11:00. An empty or Nothing
            ' entry is always looked up again.
            If currentMonSpans Is Nothing OrElse currentMonSpans.Count = 0 Then
               refreshList = True
            Else
               For Each cachedSpan As MonitoringSpanData In currentMonSpans
                  ' Checking for MaxValue first stops AddMinutes from running on the largest Date,
                  ' which would throw.
                  If cachedSpan.EndDateHour_ >= DateTime.MaxValue OrElse rawTest.RecordTime <= cachedSpan.EndDateHour_.AddMinutes(59) Then
                     'If the timespan on this record is within the update we did... no need to keep looking up entries.
                     If (rawTest.RecordTime >= cachedSpan.BeginDateHour_) Then
                        Continue For
                     End If
                  End If
                  refreshList = True
                  Exit For
               Next
            End If

            If refreshList Then
               Dim pollUSP As IUnitStackPipe = mp.FindUnitStackPipe_(rawTest.USPID)
               If pollUSP IsNot Nothing Then
                  currentMonSpans = pollUSP.FindSpans_(rawTest.CID, rawTest.RecordTime)
               Else
                  currentMonSpans = Nothing
               End If
               ' The old entry is removed first because Dictionary.Add throws on an existing key.
               monitoringSpans.Remove(masKey)
               monitoringSpans.Add(masKey, currentMonSpans)
            End If
         Else
            Dim pollUSP As IUnitStackPipe = mp.FindUnitStackPipe_(rawTest.USPID)
            If pollUSP IsNot Nothing Then
               currentMonSpans = pollUSP.FindSpans_(rawTest.CID, rawTest.RecordTime)
            Else
               currentMonSpans = Nothing
            End If
            monitoringSpans.Add(masKey, currentMonSpans)
         End If

         ' An empty list is passed on as Nothing. The cache still holds the empty list, so the
         ' next test for this key looks the spans up again.
         If currentMonSpans IsNot Nothing AndAlso currentMonSpans.Count = 0 Then
            currentMonSpans = Nothing
         End If

         'Create the DailyTestSummaryData record.
         Dim summaryDataRec As New DailyTestSummaryData
         ' And rather than AndAlso keeps PopulateDailyTestSummary running for every test even
         ' after an earlier failure.
         retVal = retVal And PopulateDailyTestSummary(summaryDataRec, rawTest, currentMonSpans)

         ' A record that comes back Nothing counts as an error, and the online or offline count it
         ' was added to above is taken back.
         If summaryDataRec Is Nothing Then
            errorCount += 1
            If Not rawTest.IsTestOffline Then
               onlineCount -= 1
            Else
               offlineCount -= 1
            End If
            Continue For
         Else
            'Count up the problems.
            If summaryDataRec.TestResultCode = TestResultCodeType.INC Then
               incompleteCount += 1
            End If
            ' Incomplete results are still added to calData; they are only counted.
            calData.Add(summaryDataRec)
         End If

      Next

      'Document problems.
      MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BDI-0459", String.Format("{0} online cal records added.", onlineCount), "DailyTestSummaryData records")
      ' The wording depends on whether offline cals were added or only checked.
      If offlineCount > 0 Then
         If reportOffline Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BDI-0460", String.Format("{0} offline cal records added.", offlineCount), "DailyTestSummaryData records")
         Else
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BDI-0461", String.Format("{0} offline cal checks performed.", offlineCount), "DailyTestSummaryData records")
         End If
      End If
      If notReportedCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BDI-0462", String.Format("{0} cals recorded as online were not reported because of operating time conflicts.", notReportedCount), "DailyTestSummaryData records")
      End If
      If incompleteCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BDI-0463", String.Format("Found {0} records with incomplete cals.", incompleteCount), "DailyTestSummaryData records")
      End If
      ' Missing-CID and error counts make the result False even when every populate call
      ' succeeded.
      If noCidCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Warn, UserDisplayLevel.Normal, "BDI-0464", String.Format("{0} cal records rejected due to missing CID.", noCidCount), "DailyTestSummaryData records")
         retVal = False
      End If
      If errorCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Warn, UserDisplayLevel.Normal, "BDI-0465", String.Format("{0} cal records rejected due to errors.", errorCount), "DailyTestSummaryData records")
         retVal = False
      End If

      Return retVal
   End Function

#End Region

End Class
End Namespace
