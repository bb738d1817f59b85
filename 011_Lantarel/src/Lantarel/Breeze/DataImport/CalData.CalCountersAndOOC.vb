Imports Lantarel.Breeze.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.DataImport
   Partial Public Class CalData
#Region "Private methods"

   ''' <summary>
   ''' Fills the four hourly cal counters and appends an OOC marker to each cal status hour, per QA
   ''' cal status record. Hours are processed in order because every counter and the OOC status
   ''' carry from one hour to the next. Records whose arrays can't be found are reported and
   ''' skipped; the result stays True.
   ''' </summary>
   Private Shared Function CalcCalCountersAndOOC(ByVal mp As MonitoringPlan, _
                                                ByVal breezeConfig As BreezeHourlyConfigDictionary, _
                                                ByVal firstDateInQtr As Date, _
                                                ByVal rawHourlyData As DPADictionary) _
                                         As Boolean
      Dim retval As Boolean = True

      'walk through the breeze config file looking for QA Status items.
      'when we find one we calculate the OOC status for every index in the QA status DPA
      For Each breezeRecord As BreezeHourlyConfigRecord In breezeConfig.Values()
         If Not breezeRecord.IsQACalStatus Then Continue For

         Dim optimeDPA As IDPANumeric = Nothing
         Dim calStatusDPA As DPA(Of String) = Nothing
         Dim hrsSinceOnlineCalDPA As DPANumeric(Of TermiteDecimal) = Nothing
         Dim hrsIntoSUGracePeriodDPA As DPANumeric(Of TermiteDecimal) = Nothing
         Dim hrsSinceAnyCalDPA As DPANumeric(Of TermiteDecimal) = Nothing
         Dim opHrsSinceOnlineCalDPA As DPANumeric(Of TermiteDecimal) = Nothing

         If Not CalcCalCountersAndOOC_GetDPAs(mp, breezeRecord, firstDateInQtr, rawHourlyData, _
                                              optimeDPA, calStatusDPA, _
                                              hrsSinceOnlineCalDPA, hrsIntoSUGracePeriodDPA, hrsSinceAnyCalDPA, opHrsSinceOnlineCalDPA) Then
            'error already detected and reported
            Continue For
         End If

         'a counter value of -1 means the counter is not running (no cal or a failed cal).
         Dim previousCCalStatus As Integer = 1
         ' D starts stopped (-1), while C, E and F start at 1, as if a cal had just passed before
         ' the quarter began.
         Dim previousDCalStatus As Integer = -1
         Dim previousECalStatus As Integer = 1
         Dim previousFCalStatus As Integer = 1
         Dim previousOOCOpHrs As Boolean = True
         ' Starts at 8 and previousHourOP starts at 1, so hour 0 is never a new op hour. A unit
         ' already running at the quarter start counts 9, 10, ... and is treated as past the first
         ' 8 operating hours.
         Dim opHoursSinceStartup As Integer = 8
         Dim previousOOC As OOCStatus = OOCStatus.IC
         Dim previousHourOP As Decimal = 1

         'iterate through the hours setting the OOC status and other counters.
         'We read the previous hours data at the beginning of the loop, but the counters we are calculating
         '  in conjunction with OOC status are placed at the end of the current iteration of the loop.
         For i As Integer = 0 To optimeDPA.Count - 1
            ' A missing op time counts as 0, so the hour is treated as non-operating.
            Dim opTime As Decimal = optimeDPA.GetValue_Decimal(i).GetValueOrDefault
            Dim operating As Boolean = (opTime <> Decimal.Zero)
            'newOpHour == true if we are starting up at the beginning of a unit/stack operating hour.
            Dim newOpHour As Boolean = (previousHourOP = Decimal.Zero AndAlso operating)
            ' Counts operating hours in the current run. On a startup it resets to 0 and the next
            ' line makes it 1. For op times 0, 1, 1 the counter reads 1 then 2.
            If newOpHour Then opHoursSinceStartup = 0
            If operating Then opHoursSinceStartup += 1

            Dim unprocessedHourlyCalStatus As String = calStatusDPA.GetValue(i)
            Dim currentHour As HourlyCalStatusInfo = ParseCalStatusString(unprocessedHourlyCalStatus)
            Dim opCalPlaceholderExists As Boolean = False
            Dim currentHourFinalOnlineCal As Nullable(Of Boolean) = New Nullable(Of Boolean)
            Dim previousHourFinalOnlineCal As Nullable(Of Boolean) = New Nullable(Of Boolean)
            Dim wasEODOpRecalOffline As Boolean = False
            Dim wasEODOpRecalOnline As Boolean = False

            If currentHour IsNot Nothing _
                  AndAlso currentHour.CalsInHour.Count <> 0 Then
               'look at all unprocessed cals preparing for OOC processing to get the last cal in hour
               'for each type (online/offline)
               Dim lastOnlineCal As OneCalResult = Nothing
               Dim lastOfflineCal As OneCalResult = Nothing

               For Each aCal As OneCalResult In currentHour.CalsInHour()
                  If aCal.IsOffline Then
                     ' The latest end time wins. On equal end times the first cal listed is kept.
                     If lastOfflineCal Is Nothing OrElse aCal.CalEndTime > lastOfflineCal.CalEndTime Then
                        lastOfflineCal = aCal
                     End If
                  Else
                     If lastOnlineCal Is Nothing OrElse aCal.CalEndTime > lastOnlineCal.CalEndTime Then
                        lastOnlineCal = aCal
                     End If
                  End If

                  ' wasEODOpRecalOffline becomes True when any cal in the hour failed, online or
                  ' offline. The OOC rules below read it that way.
                  If aCal.Failed Then wasEODOpRecalOffline = True
               Next '(aCal)

               ' A unit that did not run can't have an online cal. It is warned about and ignored,
               ' which keeps C and F from restarting on it.
               If Not operating AndAlso lastOnlineCal IsNot Nothing Then
                  'operational data shift, don't include online cals from this hour.
                  MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.BothUserAndAuditor, _
                        "BDI-0335", "Found online cal for a non-operating hour.", _
                        "Hour=" + CStr(optimeDPA.TimestampForIndex(i)), _
                        "Key=" + breezeRecord.ItemName)
                  lastOnlineCal = Nothing 'don't process this online cal, the unit didn't run so can't have an online cal
               End If
               ' An offline cal that ended before the hour's last online cal is dropped. One
               ' ending at the same time or later is kept and decides E below.
               If lastOfflineCal IsNot Nothing _
                     AndAlso lastOnlineCal IsNot Nothing _
                     AndAlso lastOfflineCal.CalEndTime < lastOnlineCal.CalEndTime Then
                  'the offline cal came before the last online cal, ignore it
                  lastOfflineCal = Nothing
               End If

               'cache information from currentHour about the last online and offline cal records from this hour
               If lastOnlineCal IsNot Nothing Then currentHourFinalOnlineCal = Not lastOnlineCal.Failed
               ' previousHourFinalOnlineCal holds the pass/fail of the last offline cal kept for
               ' this hour, not anything from the previous hour. It is Nothing when the hour has
               ' no offline cal.
               If lastOfflineCal IsNot Nothing Then previousHourFinalOnlineCal = Not lastOfflineCal.Failed

               ' True only for a passing online cal ending at minute 45 or later in a full
               ' operating hour (op time exactly 1). GetValueOrDefault short-circuits before
               ' lastOnlineCal is read, so it is never Nothing there. The placeholder test that
               ' follows also checks i < Count - 1 so the look at hour i + 1 stays in range; on
               ' the last hour no placeholder is assumed.
               wasEODOpRecalOnline = _
                  (currentHourFinalOnlineCal.GetValueOrDefault _
                   AndAlso opTime = Decimal.One _
                   AndAlso lastOnlineCal.CalEndTime.Minute > 44)

               'the only online cal is early in a full operating hour and the next hour has no cal status
               opCalPlaceholderExists = (currentHourFinalOnlineCal.GetValueOrDefault _
                           AndAlso opTime = Decimal.One _
                           AndAlso lastOnlineCal.CalEndTime.Minute <= 30 _
                           AndAlso i < optimeDPA.Count - 1 _
                           AndAlso String.IsNullOrEmpty(calStatusDPA.GetValue(i + 1)) _
                           )
            End If '(currentHour IsNot Nothing _ AndAlso .CalsInHour.Count <> 0 )

            'set C (cCalStatus), the count of hours since the last online cal
            'NOTE: unprocessed means the parameter had the default high range state marker.
            '  When MATS data was processed; the DHR state was applied to full cals only,
            '  not hi level checks.
            If currentHour IsNot Nothing _
                  AndAlso currentHour.OOCStatus = OOCStatus.NA_DefaultHighRange Then
               ' A default-high-range hour resets C, E and F to 1 and stops D, even when the hour
               ' has no cal.
               previousCCalStatus = 1
            ElseIf currentHourFinalOnlineCal Is Nothing Then
               ' Once stopped by a failed online cal, C stays at -1 until a passing online cal
               ' restarts it at 1.
               If previousCCalStatus <> -1 Then previousCCalStatus += 1
            ElseIf currentHourFinalOnlineCal.Value Then
               previousCCalStatus = 1
            Else
               previousCCalStatus = -1
            End If

            'set D (dCalStatus), the count of hours into the startup grace period
            If currentHour IsNot Nothing _
                  AndAlso currentHour.OOCStatus = OOCStatus.NA_DefaultHighRange Then
               previousDCalStatus = -1
            ElseIf previousCCalStatus = -1 Then
               previousDCalStatus = -1
            ElseIf previousOOCOpHrs Then
               ' Look-ahead for the startup grace period: after a new op hour the unit must keep
               ' running until C would pass 26. With C = 20 at i = 100, hours 101 to 107 are
               ' checked. A non-operating hour in that span cancels newOpHour, so D does not
               ' start.
               If newOpHour AndAlso previousCCalStatus <= 26 Then
                  Dim nextOpAfterCal As Integer = i + (27 - previousCCalStatus)
                  If nextOpAfterCal > optimeDPA.Count - 1 Then
                     ' Clamp to the last index so the look-ahead near the end of the quarter stays
                     ' inside the array. Hours past the quarter are not checked.
                     nextOpAfterCal = optimeDPA.Count - 1
                  End If
                  For j As Integer = i + 1 To nextOpAfterCal
                     If optimeDPA.GetValue_Decimal(j).GetValueOrDefault = Decimal.Zero Then
                        newOpHour = False
                        Exit For '(j)
                     End If
                  Next '(j)
               End If

               ' D starts only on a new op hour that follows an IC hour and when D is not already
               ' running. It is set to 0 and incremented to 1 just below.
               If newOpHour AndAlso previousOOC = OOCStatus.IC AndAlso previousDCalStatus = -1 Then
                  previousDCalStatus = 0
               End If

               If previousDCalStatus <> -1 Then
                  previousDCalStatus += 1
               End If
            End If
            ' Any online cal in the hour, passing or failed, stops D. This runs after D was
            ' incremented above, so the grace period ends on the hour of the cal.
            If currentHourFinalOnlineCal IsNot Nothing Then
               previousDCalStatus = -1
               If previousHourFinalOnlineCal Is Nothing Then
                  previousOOCOpHrs = True
               End If
            End If
            ' An offline cal kept as the hour's last cal takes away the startup grace period until
            ' the next online cal. A grace period already running (D not -1) keeps counting.
            If previousHourFinalOnlineCal IsNot Nothing AndAlso previousDCalStatus = -1 Then previousOOCOpHrs = False

            'set E (eCalStatus), the count of hours since any cal
            If currentHour IsNot Nothing _
                  AndAlso currentHour.OOCStatus = OOCStatus.NA_DefaultHighRange Then
               ' E: when the hour has both an online and an offline cal, the offline result, kept
               ' only if it ended last, overrides the online one.
               previousECalStatus = 1
            ElseIf currentHourFinalOnlineCal IsNot Nothing Then
               If currentHourFinalOnlineCal.Value Then
                  previousECalStatus = 1
                  If previousHourFinalOnlineCal IsNot Nothing Then
                     If previousHourFinalOnlineCal.Value Then
                        previousECalStatus = 1
                     Else
                        previousECalStatus = -1
                     End If
                  End If
               Else
                  previousECalStatus = -1
                  If previousHourFinalOnlineCal IsNot Nothing AndAlso previousHourFinalOnlineCal.Value Then
                     previousECalStatus = 1
                  End If
               End If
            ElseIf previousHourFinalOnlineCal IsNot Nothing Then
               If previousHourFinalOnlineCal.Value Then
                  previousECalStatus = 1
               Else
                  previousECalStatus = -1
               End If
            ElseIf previousECalStatus <> -1 Then
               previousECalStatus += 1
            End If

            'set F (fCalStatus), the count of operating hours since the last online cal
            If currentHour IsNot Nothing _
                  AndAlso currentHour.OOCStatus = OOCStatus.NA_DefaultHighRange Then
               previousFCalStatus = 1
            ElseIf operating Then
               If currentHourFinalOnlineCal IsNot Nothing Then
                  If currentHourFinalOnlineCal.Value Then
                     previousFCalStatus = 1
                  Else
                     previousFCalStatus = -1
                  End If
               ElseIf previousFCalStatus <> -1 Then
                  previousFCalStatus += 1
               End If
            End If

            'assign OOC to current hour based on the cals of the hour, the counters and the previous hour OOC state
            Dim currentHourOOC As OOCStatus = OOCStatus.IC
            Dim followingHourOOC As OOCStatus = OOCStatus.IC
            ' In a non-operating hour only the offline cal can change the status. Online cals were
            ' dropped above.
            If Not operating Then
               If previousHourFinalOnlineCal Is Nothing Then
                  'no offline cal in current hour
                  If previousDCalStatus > 8 Then
                     If Not mp.ReportsOfflineCals_ OrElse previousECalStatus > 26 Then
                        'don't report offline cals OR no cals for 26 hours
                        currentHourOOC = OOCStatus.OOC_Expired
                        followingHourOOC = OOCStatus.OOC_Expired
                     Else
                        ' With offline cals reported and a cal within 26 hours, an idle hour past
                        ' the grace period keeps the previous status.
                        currentHourOOC = previousOOC
                        followingHourOOC = previousOOC
                     End If
                  Else
                     currentHourOOC = previousOOC
                     followingHourOOC = previousOOC
                  End If
               ElseIf previousHourFinalOnlineCal Then
                  'passed offline cal
                  If previousCCalStatus = -1 Then
                     currentHourOOC = OOCStatus.OOC_Failed
                  End If
                  followingHourOOC = currentHourOOC
               Else
                  'failed offline cal
                  currentHourOOC = OOCStatus.OOC_Failed
                  followingHourOOC = OOCStatus.OOC_Failed
               End If
            ElseIf currentHourFinalOnlineCal Is Nothing Then
               'no online cal in current hour
               Dim calOOC As OOCStatus = OOCStatus.IC
               ' Precedence: failed last online cal, then a failed last cal of any kind (only when
               ' offline cals are reported), then the in-control windows. Those windows are C up
               ' to 26, D from 1 to 8, or, with offline cals, E up to 26 and F running and up to
               ' 26.
               If previousCCalStatus = -1 Then
                  'last online cal failed
                  calOOC = OOCStatus.OOC_Failed
               ElseIf mp.ReportsOfflineCals_ AndAlso previousECalStatus = -1 Then
                  'last cal failed
                  calOOC = OOCStatus.OOC_Failed
               ElseIf previousCCalStatus <= 26 OrElse (previousDCalStatus <> -1 AndAlso previousDCalStatus <= 8) OrElse _
                      (mp.ReportsOfflineCals_ AndAlso previousECalStatus <= 26 AndAlso previousFCalStatus <> -1 AndAlso previousFCalStatus <= 26) Then
                  calOOC = OOCStatus.IC
               Else
                  calOOC = OOCStatus.OOC_Expired
               End If

               ' With no cal of either kind, a non-IC status carries forward until a cal resolves
               ' it. Only an IC hour is re-judged from the counters.
               If previousHourFinalOnlineCal Is Nothing Then
                  'no offline cal either, keep the previous hour OOC status if there was one
                  If previousOOC <> OOCStatus.IC Then
                     currentHourOOC = previousOOC
                  Else
                     currentHourOOC = calOOC
                  End If
                  followingHourOOC = currentHourOOC
               ElseIf previousHourFinalOnlineCal.Value Then
                  'passed offline cal
                  If Not wasEODOpRecalOffline Then
                     If previousOOC <> OOCStatus.IC Then
                        currentHourOOC = OOCStatus.OOC_ProbableNSD
                     Else
                        currentHourOOC = calOOC
                     End If
                     followingHourOOC = calOOC
                  Else
                     currentHourOOC = OOCStatus.OOC_ProbableNSD
                     followingHourOOC = calOOC
                  End If
               Else
                  'failed offline cal
                  currentHourOOC = OOCStatus.OOC_Failed
                  followingHourOOC = OOCStatus.OOC_Failed
               End If
            ElseIf Not currentHourFinalOnlineCal.Value Then
               'current hour online cal failed
               currentHourOOC = OOCStatus.OOC_Failed
               followingHourOOC = OOCStatus.OOC_Failed
            ElseIf Not wasEODOpRecalOffline Then
               'there was a passing cal during an operating hour and no failed cal
               If previousOOC <> OOCStatus.IC Then
                  ' Recovery from out of control by a passing online cal: a late-hour cal (minute
                  ' 45 or later) gives NSD, the placeholder case gives IC, anything else gives
                  ' probable NSD.
                  If wasEODOpRecalOnline Then
                     currentHourOOC = OOCStatus.OOC_NSD
                  ElseIf opCalPlaceholderExists Then
                     currentHourOOC = OOCStatus.IC
                  Else
                     currentHourOOC = OOCStatus.OOC_ProbableNSD
                  End If
               Else
                  currentHourOOC = OOCStatus.IC
               End If
               followingHourOOC = OOCStatus.IC
            ElseIf previousHourFinalOnlineCal Is Nothing OrElse previousHourFinalOnlineCal.Value Then
               'passing online cal, but some cal in the hour failed
               currentHourOOC = OOCStatus.OOC_ProbableNSD
               followingHourOOC = OOCStatus.IC
            Else
               'passing online cal, failed offline cal
               currentHourOOC = OOCStatus.OOC_ProbableNSD
               ' A passing online cal leaves this hour probable NSD, but the failed offline cal
               ' puts the following hour OOC-failed.
               followingHourOOC = OOCStatus.OOC_Failed
            End If

            'set the current hour OOC status
            If operating And currentHourOOC <> OOCStatus.IC Then

               'handle exceptional cases of OOC expired
               If currentHourOOC = OOCStatus.OOC_Expired AndAlso Not previousOOCOpHrs Then
                  ' An expired status within the first 8 operating hours of a run, with the grace
                  ' period taken away by an offline cal, becomes the no-startup-grace-period variant.
                  If opHoursSinceStartup > 0 AndAlso opHoursSinceStartup <= 8 Then
                     ' set OOC-expired-nosgp variation
                     currentHourOOC = OOCStatus.OOC_Expired_NoSGP
                  End If
               End If

               Dim OOCTStampValue As String = Nothing
               ' Only these statuses have a text form to write into the cal status string.
               Select Case currentHourOOC
                  Case OOCStatus.OOC_Dual : OOCTStampValue = "OOC-dual"
                  Case OOCStatus.OOC_Expired : OOCTStampValue = "OOC-expired"
                  Case OOCStatus.OOC_Expired_NoSGP : OOCTStampValue = "OOC-expired-noSGP"
                  Case OOCStatus.OOC_Failed : OOCTStampValue = "OOC-failed"
                  Case OOCStatus.OOC_NSD : OOCTStampValue = "OOC-nsd"
                  Case OOCStatus.OOC_ProbableNSD : OOCTStampValue = "OOC?-nsd"
               End Select

               ' Do current hour updating
               If String.IsNullOrEmpty(unprocessedHourlyCalStatus) Then
                  unprocessedHourlyCalStatus = OOCTStampValue
               ElseIf Not unprocessedHourlyCalStatus.Contains("OOC") Then
                  unprocessedHourlyCalStatus = String.Format("{0}, {1}", unprocessedHourlyCalStatus, OOCTStampValue)
               End If
               calStatusDPA.SetValue(i, unprocessedHourlyCalStatus)
            End If

            'done with OOC calculation, write the current hour counters that are running
            If hrsSinceOnlineCalDPA IsNot Nothing _
                  AndAlso previousCCalStatus > 0 Then
               hrsSinceOnlineCalDPA.SetValue(i, previousCCalStatus)
            End If
            If hrsIntoSUGracePeriodDPA IsNot Nothing _
                  AndAlso previousDCalStatus > 0 Then
               hrsIntoSUGracePeriodDPA.SetValue(i, previousDCalStatus)
            End If
            If hrsSinceAnyCalDPA IsNot Nothing _
                  AndAlso previousECalStatus > 0 Then
               hrsSinceAnyCalDPA.SetValue(i, previousECalStatus)
            End If
            If opHrsSinceOnlineCalDPA IsNot Nothing _
                  AndAlso previousFCalStatus > 0 Then
               opHrsSinceOnlineCalDPA.SetValue(i, previousFCalStatus)
            End If

            'done with the hour.  Assign "last hour"
            previousHourOP = opTime
            ' The next hour inherits followingHourOOC, not currentHourOOC. A probable-NSD or NSD
            ' mark therefore stays on this hour only.
            previousOOC = followingHourOOC
         Next '(i)
      Next '(breezeRecord)

      Return retval
   End Function
   
   ''' <summary>
   ''' The outputs are cleared first so a failed lookup leaves Nothing. Lookups continue after a
   ''' failure so every missing item is reported. The result is False if any needed array is
   ''' missing.
   ''' </summary>
   Private Shared Function CalcCalCountersAndOOC_GetDPAs(ByVal mp As MonitoringPlan, _
                                                         ByVal breezeRecord As BreezeHourlyConfigRecord, _
                                                         ByVal firstDateInQtr As Date, _
                                                         ByVal rawHourlyData As DPADictionary, _
                                                         ByRef optimeDPA As IDPANumeric, _
                                                         ByRef calStatusDPA As DPA(Of String), _
                                                         ByRef hrsSinceOnlineCalDPA As DPANumeric(Of TermiteDecimal), _
                                                         ByRef hrsIntoSUGracePeriodDPA As DPANumeric(Of TermiteDecimal), _
                                                         ByRef hrsSinceAnyCalDPA As DPANumeric(Of TermiteDecimal), _
                                                         ByRef opHrsSinceOnlineCalDPA As DPANumeric(Of TermiteDecimal) _
                                                         ) As Boolean
      Dim retval As Boolean = True

      'clear all of the output variables
      Dim itemName As String = Nothing

      optimeDPA = Nothing
      calStatusDPA = Nothing
      hrsSinceOnlineCalDPA = Nothing
      hrsIntoSUGracePeriodDPA = Nothing
      hrsSinceAnyCalDPA = Nothing
      opHrsSinceOnlineCalDPA = Nothing

      itemName = HourlyParameterFunctions.AssembleItemName(breezeRecord.ORIS, breezeRecord.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
      optimeDPA = TryCast(rawHourlyData.ItemOrNothing(itemName), IDPANumeric)
      If optimeDPA Is Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.BothUserAndAuditor, _
               "BDI-0337", "Can't determine hourly cal status. Can't find unit op-time.", _
               "Key=" + itemName)
         'this is probably a coding error.  At any rate, it is an error condition
         retval = False
      End If

      'get the cal status DPA
      calStatusDPA = TryCast(rawHourlyData.ItemOrNothing(breezeRecord.ItemName), DPA(Of String))
      If calStatusDPA Is Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.BothUserAndAuditor, _
               "BDI-0338", "Can't determine hourly cal status. Can't find cal status DPA.", _
               "Key=" + breezeRecord.ItemName)
         'this is probably a coding error.  At any rate, it is an error condition
         retval = False
      End If

      '---------------------------------------------------------------------
      'setup all of the counter DPAs
      Dim hourSinceOnlineCalParam As BreezeHourlyParameterEnum
      Dim hrsIntoSUGracePeriodParam As BreezeHourlyParameterEnum
      Dim hrsSinceAnyCalParam As BreezeHourlyParameterEnum
      Dim opHrsSinceOnlineCalParam As BreezeHourlyParameterEnum

      Select Case breezeRecord.Parameter
         Case BreezeHourlyParameterEnum.CO2_QACalStatus
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCal
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriod
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCal
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCal
         Case BreezeHourlyParameterEnum.CO2_QACalStatusLowRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCalLowRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriodLowRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCalLowRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCalLowRange
         Case BreezeHourlyParameterEnum.Flow_QACalStatus
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineCal
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodCal
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.Flow_QAHrsSinceAnyCal
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.Flow_QAOpHrsSinceOnlineCal
         Case BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineIntfCheck
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodIntfCheck
            ' The interference check has no any-cal or op-hours counters. Those two arrays are
            ' never set up for it (see the ReportsOfflineCals_ test below), so the caller skips
            ' writing them.
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.Unknown
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.Unknown
         Case BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalHighRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodHighRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalHighRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalHighRange
         Case BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalLowRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodLowRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalLowRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalLowRange
         Case BreezeHourlyParameterEnum.O2Dry_QACalStatus
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCal
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriod
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCal
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCal
         Case BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCalLowRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriodLowRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCalLowRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCalLowRange
         Case BreezeHourlyParameterEnum.O2Wet_QACalStatus
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCal
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriod
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCal
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCal
         Case BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCalLowRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriodLowRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCalLowRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCalLowRange
         Case BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalHighRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodHighRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalHighRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalHighRange
         Case BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange
            hourSinceOnlineCalParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalLowRange
            hrsIntoSUGracePeriodParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodLowRange
            hrsSinceAnyCalParam = BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalLowRange
            opHrsSinceOnlineCalParam = BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalLowRange
         Case Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.BothUserAndAuditor, _
                  "BDI-0339", "Can't determine hourly cal status. Unrecognized Breeze config record.", _
                  "Key=" + breezeRecord.ItemName)
            'this is probably a coding error.  At any rate, it is an error condition
            retval = False
            Exit Select
      End Select 'end select of breezeRecord.Parameter

      'get the dpa for hourSinceOnlineCal parameter.
      itemName = HourlyParameterFunctions.AssembleItemName(breezeRecord.ORIS, breezeRecord.UnitStackPipeID, hourSinceOnlineCalParam, Nothing)
      hrsSinceOnlineCalDPA = SetupOneDPANumeric(Of TermiteDecimal)(itemName, firstDateInQtr, rawHourlyData)
      retval = retval And (hrsSinceOnlineCalDPA IsNot Nothing)

      'get the dpa for hrsIntoSUGracePeriod parameter
      itemName = HourlyParameterFunctions.AssembleItemName(breezeRecord.ORIS, breezeRecord.UnitStackPipeID, hrsIntoSUGracePeriodParam, Nothing)
      hrsIntoSUGracePeriodDPA = SetupOneDPANumeric(Of TermiteDecimal)(itemName, firstDateInQtr, rawHourlyData)
      retval = retval And (hrsIntoSUGracePeriodDPA IsNot Nothing)

      ' The any-cal and op-hours arrays exist only when the plan reports offline cals and the
      ' record is not the interference check. Otherwise they stay Nothing.
      If mp.ReportsOfflineCals_ AndAlso breezeRecord.Parameter <> BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus Then
         'get the dpa for hrsSinceAnyCal parameter
         itemName = HourlyParameterFunctions.AssembleItemName(breezeRecord.ORIS, breezeRecord.UnitStackPipeID, hrsSinceAnyCalParam, Nothing)
         hrsSinceAnyCalDPA = SetupOneDPANumeric(Of TermiteDecimal)(itemName, firstDateInQtr, rawHourlyData)
         retval = retval And (hrsSinceAnyCalDPA IsNot Nothing)

         'get the dpa for opHrsSinceOnlineCal parameter
         itemName = HourlyParameterFunctions.AssembleItemName(breezeRecord.ORIS, breezeRecord.UnitStackPipeID, opHrsSinceOnlineCalParam, Nothing)
         opHrsSinceOnlineCalDPA = SetupOneDPANumeric(Of TermiteDecimal)(itemName, firstDateInQtr, rawHourlyData)
         retval = retval And (opHrsSinceOnlineCalDPA IsNot Nothing)
      End If '(mp.ReportsOfflineCals_)

      Return retval
   End Function

   ''' <summary>
   ''' Marks operating hours OOC-dual when a passing cal of either range ended no later than a
   ''' failed cal of either range. Only CEMS component records are checked, and an already
   ''' OOC-failed range is never marked.
   ''' </summary>
   Private Shared Function CalcDualRangeOOC(ByVal mp As MonitoringPlan, _
                                            ByVal breezeConfig As BreezeHourlyConfigDictionary, _
                                            ByVal firstDateInQtr As Date, _
                                            ByVal rawHourlyData As DPADictionary _
                                         ) As Boolean
      ' This equals the default Date value, so end times not yet set compare equal to it. An unset
      ' failure time is never at or after a set success time.
      Const EmptyTStampValue As Date = #12:00:00 AM#

      Dim retval As Boolean = True

      'walk through the breeze config file looking for component ID parameters.
      'when we find one we check the cals of the current and the partner range for every hour.
      For Each breezeRecord As BreezeHourlyConfigRecord In breezeConfig.Values()
         If Not breezeRecord.IsCID Or breezeRecord.Parameter = BreezeHourlyParameterEnum.Flow_CID Then
            Continue For 'checks are only performed against CEMS instruments
         End If

#Region "get the currentRange and partnerRange DPAs"
         Dim optimeDPA As IDPANumeric = Nothing
         Dim componentIDDPA As DPA(Of String) = Nothing
         Dim currentRangeCalStatusDPA As DPA(Of String) = Nothing
         Dim partnerRangeCalStatusDPA As DPA(Of String) = Nothing


         If Not CalcDualRangeOOC_GetDPAs(mp, breezeRecord, rawHourlyData, _
                                         optimeDPA, componentIDDPA, currentRangeCalStatusDPA, partnerRangeCalStatusDPA) Then
            'error already detected and reported
            Continue For
         End If

         If optimeDPA Is Nothing OrElse componentIDDPA Is Nothing OrElse currentRangeCalStatusDPA Is Nothing OrElse partnerRangeCalStatusDPA Is Nothing Then
            Continue For
         End If
#End Region 'get the currentRange and partnerRange DPAs

#Region "find the nearest failed/successful cals and set the OOC status"
         'track the end times of the latest failed and successful cals of both ranges
         Dim prevCurrentRangeFailCalEndTime As Date = Nothing
         Dim prevPartnerRangeFailCalEndTime As Date = Nothing
         Dim prevCaseACurrentSuccessCalEndTime As Date = Nothing
         Dim prevCasePPartnerSuccessCalEndTime As Date = Nothing
         Dim prevCurrentRangeFailOfflineCalEndTime As Date = Nothing
         Dim prevPartnerRangeFailOfflineCalEndTime As Date = Nothing
         Dim prevCaseACurrentSuccessOfflineCalEndTime As Date = Nothing
         Dim prevCasePPartnerSuccessOfflineCalEndTime As Date = Nothing

         For i As Integer = 0 To componentIDDPA.Count - 1
            Dim opTime As TermiteDecimal = optimeDPA.GetValue_Decimal(i)
            ' Cal times are tracked for every hour, but marks are written only when this value is
            ' above zero.
            Dim operational As Boolean = (opTime.GetValueOrDefault > Decimal.Zero)

            Dim componentID As String = componentIDDPA.GetValue(i)
            Dim unProcessedCurrentRangeCalStatus As String = currentRangeCalStatusDPA.GetValue(i)
            Dim unProcessedPartnerRangeCalStatus As String = partnerRangeCalStatusDPA.GetValue(i)
            ' A missing status becomes "" so the empty-string branches below write a bare
            ' "OOC-dual".
            If unProcessedCurrentRangeCalStatus Is Nothing Then unProcessedCurrentRangeCalStatus = ""
            If unProcessedPartnerRangeCalStatus Is Nothing Then unProcessedPartnerRangeCalStatus = ""

            Dim currentRangeCalStatus As HourlyCalStatusInfo = ParseCalStatusString(unProcessedCurrentRangeCalStatus)
            Dim partnerRangeCalStatus As HourlyCalStatusInfo = ParseCalStatusString(unProcessedPartnerRangeCalStatus)

            'get the cals in the current hour for the current range and determine their end times.
            For Each aCal As OneCalResult In currentRangeCalStatus.CalsInHour()
               Dim offline As Boolean = aCal.IsOffline
               Dim failed As Boolean = aCal.Failed
               Dim calEndTime As Date = CalcDualRangeOOC_DetermineCalEndTime(componentIDDPA.TimestampForIndex(i), aCal, partnerRangeCalStatus.CalsInHour)

               If failed Then
                  If Not offline Then
                     prevCurrentRangeFailCalEndTime = calEndTime
                  End If
                  prevCurrentRangeFailOfflineCalEndTime = calEndTime
               Else
                  If Not offline Then
                     prevCaseACurrentSuccessCalEndTime = calEndTime
                  End If
                  prevCaseACurrentSuccessOfflineCalEndTime = calEndTime
               End If 'If failed
            Next '(aCal)

            'same for the partner range.
            For Each aCal As OneCalResult In partnerRangeCalStatus.CalsInHour
               Dim offline As Boolean = aCal.IsOffline
               Dim failed As Boolean = aCal.Failed
               Dim calEndTime As Date = CalcDualRangeOOC_DetermineCalEndTime(componentIDDPA.TimestampForIndex(i), aCal, currentRangeCalStatus.CalsInHour)

               If failed Then
                  If Not offline Then
                     prevPartnerRangeFailCalEndTime = calEndTime
                  End If
                  prevPartnerRangeFailOfflineCalEndTime = calEndTime
               Else
                  If Not offline Then
                     prevCasePPartnerSuccessCalEndTime = calEndTime
                  End If
                  prevCasePPartnerSuccessOfflineCalEndTime = calEndTime
               End If 'If failed
            Next '(aCal)

            'a successful cal that is not later than a failed cal of either range marks the ranges
            '   that are not already OOC failed.
            Dim currentRangeIsDual As Boolean = False
            Dim partnerRangeIsDual As Boolean = False
            ' The comparison is <=, so a success and a failure ending at the same moment mark the
            ' ranges dual.
            If (prevCaseACurrentSuccessCalEndTime <> EmptyTStampValue AndAlso _
                        (prevCaseACurrentSuccessCalEndTime <= prevPartnerRangeFailCalEndTime _
                              OrElse prevCaseACurrentSuccessCalEndTime <= prevCurrentRangeFailCalEndTime)) _
                  OrElse (prevCaseACurrentSuccessOfflineCalEndTime <> EmptyTStampValue AndAlso _
                        (prevCaseACurrentSuccessOfflineCalEndTime <= prevPartnerRangeFailOfflineCalEndTime _
                              OrElse prevCaseACurrentSuccessOfflineCalEndTime <= prevCurrentRangeFailOfflineCalEndTime)) _
                  OrElse (prevCasePPartnerSuccessCalEndTime <> EmptyTStampValue AndAlso _
                        (prevCasePPartnerSuccessCalEndTime <= prevCurrentRangeFailCalEndTime _
                              OrElse prevCasePPartnerSuccessCalEndTime <= prevPartnerRangeFailCalEndTime)) _
                  OrElse (prevCasePPartnerSuccessOfflineCalEndTime <> EmptyTStampValue AndAlso _
                        (prevCasePPartnerSuccessOfflineCalEndTime <= prevCurrentRangeFailOfflineCalEndTime _
                              OrElse prevCasePPartnerSuccessOfflineCalEndTime <= prevPartnerRangeFailOfflineCalEndTime)) Then
               If currentRangeCalStatus.OOCStatus <> OOCStatus.OOC_Failed Then
                  currentRangeIsDual = True
               End If '(<> Failed)
               If partnerRangeCalStatus.OOCStatus <> OOCStatus.OOC_Failed Then
                  partnerRangeIsDual = True
               End If '(<> Failed)
            End If

            If currentRangeIsDual OrElse partnerRangeIsDual Then
#Region "get mp data structure for hour/range"
               Dim targetRange As ComponentData = Nothing

               Try
                  Dim hourTstamp As Date = componentIDDPA.TimestampForIndex(i)
                  ' The marks are kept only if the analyzer range covering the hour has
                  ' OperatingHourOutsideDHR. Any other indicator clears both. If no range covers
                  ' the hour, or the lookup throws, the marks stand.
                  targetRange = mp.FindUnitStackPipe_(breezeRecord.UnitStackPipeID).FindComponent_(componentID)

                  For Each aRange As AnalyzerRangeData In targetRange.AnalyzerRangeData
                     If hourTstamp >= aRange.BeginDateHour_ _
                           AndAlso hourTstamp <= aRange.EndDateHour_ Then
                        'this is the correct analyzer range
                        If Lantarel.Breeze.XmlMonPlan.IndicatorType.OperatingHourOutsideDHR = aRange.DualRangeIndicator Then
                           Exit For '(aRange)
                        Else
                           currentRangeIsDual = False
                           partnerRangeIsDual = False
                           Exit For '(aRange)
                        End If
                     End If 'hourTstamp >= aRange.BeginDateHour and <= aRange.EndDateHour
                  Next '(aRange)
               Catch ex As Exception
                  MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.BothUserAndAuditor, _
                        "BDI-0340", _
                        String.Format("Can't determine hourly cal status. Can't find component '{0}'.", componentID), _
                        "Key=" + breezeRecord.ItemName, _
                        "TStamp=" + CStr(componentIDDPA.TimestampForIndex(i)), _
                        ex.Message)
                  retval = False
               End Try
#End Region

               If currentRangeIsDual Then
                  'Case A; mark the current range hour OOC-dual
                  If operational Then
                     ' An empty status gets "OOC-dual", a probable NSD marker is replaced by it,
                     ' and an IC status has it appended. Any other OOC marker is left as is.
                     If String.IsNullOrEmpty(unProcessedCurrentRangeCalStatus) Then
                        unProcessedCurrentRangeCalStatus = "OOC-dual"
                     ElseIf currentRangeCalStatus.OOCStatus = OOCStatus.OOC_ProbableNSD Then
                        unProcessedCurrentRangeCalStatus = unProcessedCurrentRangeCalStatus.Replace("OOC?-nsd", "OOC-dual")
                     ElseIf currentRangeCalStatus.OOCStatus = OOCStatus.IC Then
                        unProcessedCurrentRangeCalStatus &= ", OOC-dual"
                     End If
                     currentRangeCalStatusDPA.SetValue(i, unProcessedCurrentRangeCalStatus)
                  End If '(operational)
               End If '(currentRangeIsDual)

               If partnerRangeIsDual Then
                  'Case P; mark the partner range hour OOC-dual
                  If operational Then
                     If String.IsNullOrEmpty(unProcessedPartnerRangeCalStatus) Then
                        unProcessedPartnerRangeCalStatus = "OOC-dual"
                     ElseIf partnerRangeCalStatus.OOCStatus = OOCStatus.OOC_ProbableNSD Then
                        unProcessedPartnerRangeCalStatus = unProcessedPartnerRangeCalStatus.Replace("OOC?-nsd", "OOC-dual")
                     ElseIf partnerRangeCalStatus.OOCStatus = OOCStatus.IC Then
                        unProcessedPartnerRangeCalStatus &= ", OOC-dual"
                     End If
                     partnerRangeCalStatusDPA.SetValue(i, unProcessedPartnerRangeCalStatus)
                  End If '(operational)
               End If '(partnerRangeIsDual)
            End If '(currentRangeIsDual OrElse partnerRangeIsDual)
         Next '(i as integer)
#End Region 'find the nearest failed/successful cals and set the OOC status
      Next '(record in breezeCfg)

      Return retval
   End Function
#End Region 'private functions
End Class
End Namespace
