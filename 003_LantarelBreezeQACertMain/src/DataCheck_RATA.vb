' Validates RATA test records from a QA certification data file against a monitoring plan. Each
' problem is reported through RaiseMessage and, when the caller passes a list, as a RATAConflict
' entry. CheckRATAs pairs each RATA test with its unit/stack and monitoring system, runs
' CheckRATAOneTest on each pair, and then flags duplicate test numbers and failed results.
' CheckRATAOneTest checks the test-level fields against its load summaries, then hands off to
' CheckRATAOneSummary per load level, CheckProtocolGasses for cylinder records and CheckAETBRecord
' for testing-body records; flow runs go on through CheckFlowRun and CheckTraverseData per
' traverse point. Results are merged with non-short-circuit And, so every check runs and a single
' call reports all the problems it finds.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General.CalendarRoutines
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General.GasTypeCodeUtilities
Imports Lantarel.Breeze.QACertMain.DataPrep_RATA
Imports System.Math

Namespace Lantarel.Breeze.QACertMain
''' <summary>
''' Holds no state of its own. Every function works only on its arguments and on RaiseMessage, so
''' calls may come in any order.
''' </summary>
Public Module DataCheck_RATA
   ''' <summary>
   ''' Checks all of the individual XML entries for the RATA tests in a list against the Monitoring Plan.
   ''' </summary>
   ''' <param name="mpMonPlan">Monitoring Plan tied to this DataCheck file.</param>
   ''' <param name="tsdRATATests">List of RATA test data from a DataCheck file.</param>
   ''' <param name="errors">An optional list of problems encountered checking the data.</param>
   ''' <returns>True if there are no issues with the data.</returns>
   Public Function CheckRATAs(ByVal mpMonPlan As MonitoringPlan, ByVal tsdRATATests As List(Of TestSummaryData), Optional ByVal errors As List(Of RATAConflict) = Nothing) As Boolean
      'Returns True if there are no problems
      Dim Passed As Boolean = True, sErr As String = ""
      ' Keyed by the test record itself, and each accepted test is paired with the unit/stack and
      ' system found for it. Only tests that land here are checked further, counted for duplicate
      ' numbers or reported as failed. Whether two records count as the same key depends on
      ' TestSummaryData's own equality.
      Dim tUnitSystemPairs As New Dictionary(Of TestSummaryData, UnitSystemInstancePair)
      ' Collects each accepted test number followed by the delimiter, for the duplicate scan at
      ' the end.
      Dim sTestIDs As String
      ' The caller's list is cleared first, so afterwards it holds only the conflicts from this
      ' call.
      If errors IsNot Nothing Then errors.Clear()
      ' Without a plan no system can be looked up, so the call ends here with False and nothing is
      ' added to errors.
      If mpMonPlan Is Nothing Then
         RaiseMessage(SeverityLevel.Critical, "BQAM-0426", "Cannot check RATA dtata without supplying a Monitoring Plan.")
         Return False
      End If

      'Determine that the system IDs are valid before we do anything else
      If tsdRATATests IsNot Nothing Then
         For Each tsdTest As TestSummaryData In tsdRATATests
            ' Tests of any other type are skipped with an information message and do not change
            ' the result.
            If tsdTest.TestTypeCode <> TestTypeCodeType.RATA Then
               RaiseMessage(SeverityLevel.Information, "BQAM-0430", String.Format("Ignoring test type '{0}' of test '{1}' for RATA checking.", FirstEnumName(tsdTest.TestTypeCode), tsdTest.TestNumber))
               Continue For
            End If

            ' Looks up the unit/stack first and then the system within it. A miss at either step
            ' leaves sys as Nothing, which lands in the 'cannot find system' branch below.
            Dim usp As IUnitStackPipe = mpMonPlan.FindUnitStackPipe_(tsdTest.USPID)
            Dim sys As MonitoringSystemData = Nothing

            If usp IsNot Nothing Then
               sys = usp.FindMonSystem_(tsdTest.MonitoringSystemID)
            End If 'USP is nothing

            If sys IsNot Nothing Then
               Select Case sys.SystemTypeCode
                  ' Only these system types are paired for RATA checking. Any other type is
                  ' reported as not needing a RATA and makes the result False, but that test gets
                  ' no further checks.
                  Case SystemTypeCodeType.CO2, SystemTypeCodeType.FLOW, SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM, SystemTypeCodeType.NOx, SystemTypeCodeType.NOxC, SystemTypeCodeType.O2, SystemTypeCodeType.SO2
                     Dim USPSysPair As UnitSystemInstancePair
                     ' A second entry for the same key is only raised as a message. It is not
                     ' added to errors and does not change the result.
                     If Not tUnitSystemPairs.ContainsKey(tsdTest) Then
                        USPSysPair.USP = usp
                        USPSysPair.System = sys
                        tUnitSystemPairs.Add(tsdTest, USPSysPair)
                     Else
                        RaiseMessage(SeverityLevel.Critical, "BQAM-0427", String.Format("Unable to add test '{0}' for system '{1}' to RATA collection because of duplication of entries.", tsdTest.TestNumber, tsdTest.MonitoringSystemID))
                     End If

                  Case Else
                     sErr = String.Format("Test '{0}' for system '{1}' is of type '{2}' and does not require a RATA.", tsdTest.TestNumber, tsdTest.MonitoringSystemID, sys.SystemTypeCode.ToString)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0428", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsdTest.USPID, tsdTest.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.No, sErr))
                     Passed = False
               End Select

            Else
               ' A missing unit/stack or system is a Serious conflict shown to the user. The
               ' wrong-type case above is instead a Warning with display set to No.
               sErr = String.Format("Cannot find system '{0}' for Unit/Stack '{1}' in Monitoring Plan.", tsdTest.MonitoringSystemID, tsdTest.USPID)
               RaiseMessage(SeverityLevel.Warning, "BQAM-0429", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsdTest.USPID, tsdTest.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If

         Next
      End If

      'Now, perform all data checks in the collection
      Try
         ' Every pair is checked even after one fails, because And evaluates both sides. An
         ' exception while checking any test ends this loop, so the tests after it are not
         ' checked. It is raised as a critical message and the result becomes False, and the
         ' duplicate and failed-result scans below still run.
         For Each tsd As TestSummaryData In tUnitSystemPairs.Keys
            Passed = Passed And CheckRATAOneTest(mpMonPlan, tsd, tUnitSystemPairs(tsd).USP, tUnitSystemPairs(tsd).System, errors)
         Next
      Catch ex As Exception
         RaiseMessage(SeverityLevel.Critical, "BQAM-0592", ex.Message)
         Passed = False
      End Try

      'Finally, check for duplicate RATA test IDs and any tests that are ungradeable
      sTestIDs = "|@|"
      ' Numbers are compared across every accepted test, whatever its system, so the same number
      ' on two different systems still counts as a duplicate.
      For Each tsd As TestSummaryData In tUnitSystemPairs.Keys
         Dim sTestID As String = tsd.TestNumber & "|@|"  'The character combo should never turn up in a test number by accident. Does not seem possible considering formatting.
         ' Each number is stored followed by the delimiter, and the search adds the leading
         ' delimiter, so only whole numbers match. Example: after 'A1' the string is '|@|A1|@|'. A
         ' later 'A1' finds '|@|A1|@|' and is a duplicate, while a later '1' searches for
         ' '|@|1|@|', which is not present.
         If sTestIDs.Contains("|@|" & sTestID) Then
            sErr = String.Format("Duplicate RATA Test ID '{0}' found for system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Error, "BQAM-0431", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         Else
            sTestIDs &= sTestID
         End If
      Next

      ' Runs after all other checks. A FAILED result is reported in addition to any data
      ' conflicts, with the Failed severity and a request for a message box.
      For Each tsd As TestSummaryData In tUnitSystemPairs.Keys
         If tsd.TestResultCode = TestSummaryTestResultCodeType.FAILED Then
            sErr = String.Format("RATA test '{0}' system '{1}' failed to pass.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Information, "BQAM-0432", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Failed, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.YesWithMsgBox, sErr))
            Passed = False
         End If
      Next

      ' True only when no stage above found a problem.
      Return Passed
   End Function

   ''' <summary>
   ''' Checks all of the individual XML entries for this test in a list against the Monitoring Plan.
   ''' </summary>
   ''' <param name="mpMonPlan">Monitoring Plan tied to this DataCheck file.</param>
   ''' <param name="tsdRATATest">Data from a DataCheck file for a the specific RATA test.</param>
   ''' <param name="errors">An optional list of problems encountered checking the data.</param>
   ''' <returns>True if there are no issues with the data.</returns>
   Public Function CheckRATAs(ByVal mpMonPlan As MonitoringPlan, ByVal tsdRATATest As TestSummaryData, Optional ByVal errors As List(Of RATAConflict) = Nothing) As Boolean
      ' Wraps the single test in a list, so it goes through the same pairing, per-test checks and
      ' duplicate scan as a batch.
      Dim lTests As New List(Of TestSummaryData)
      lTests.Add(tsdRATATest)
      Return CheckRATAs(mpMonPlan, lTests, errors)
   End Function

   ''' <summary>
   ''' Checks one RATA test already paired with its unit/stack and system. Order matters where later
   ''' steps use earlier values. The summary scan fills the maxima, run date range and pass flags
   ''' used by the result, frequency and consistency checks. The qualification block picks pQual for
   ''' the later single-load rule. Each problem is recorded and checking continues. The summary,
   ''' protocol gas and testing-body results are merged in at the end.
   ''' </summary>
   Private Function CheckRATAOneTest(ByVal mp As MonitoringPlan, ByVal tsd As TestSummaryData, ByVal usp As IUnitStackPipe, ByVal sys As MonitoringSystemData, ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""
      Dim rd As RATAData, pQual As TestQualificationData

      'Exactly one RATAData record should be present
      If tsd.Items Is Nothing OrElse tsd.Items.Count <> 1 Then
         Dim c As Integer = 0
         If tsd.Items IsNot Nothing Then c = tsd.Items.Count
         sErr = String.Format("RATAs require one RATA Data record, test '{0}' has {1}.", tsd.TestNumber, c)
         RaiseMessage(SeverityLevel.Error, "BQAM-0433", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If tsd.Items IsNot Nothing AndAlso tsd.Items.Count > 0 Then
         ' TryCast yields Nothing when the first item is some other record type. That case is then
         ' reported as unreadable, the same as an empty list.
         rd = TryCast(tsd.Items(0), RATAData)
      Else
         rd = Nothing
      End If
      If rd Is Nothing Then
         sErr = String.Format("RATA data is unreadable for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Error, "BQAM-0434", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      Else
         'We should be able to get the summary data from the Run College, but we will check it here anyhow.
         Dim tBeginDate As Date?, tEndDate As Date?
         ' bPass ends True only if every load summary reports a bias adjustment factor. bAPSPass
         ' becomes True if any summary's APS indicator is Y. Both feed the result-code check
         ' below. With no summaries, bPass stays True and bAPSPass stays False.
         Dim bPass As Boolean = True, bAPSPass As Boolean = False
         ' The largest relative accuracy and the largest counted BAF over the summaries. Both are
         ' compared later with the test-level values.
         Dim dMaxRelAcc, dMaxBAF As Decimal?
         Dim bMaxRelAccValid As Boolean = True 'Set False if there is an invalid mean difference
         tBeginDate = Nothing
         tEndDate = Nothing

         ' Reused for two different questions inside the loop. First it answers whether this
         ' summary's level counts toward the maximum BAF. Then it answers whether the summary
         ' meets the relative-accuracy or mean-difference limit.
         Dim dMeanDiffPass As Boolean
         Dim mld As MonitoringLoadData = Nothing

         ' The monitor load record in force at the test end time decides which operating levels
         ' count as normal for the BAF maximum. Without an end time, no record is looked up.
         If tsd.EndDateTime_.HasValue Then
            mld = usp.FindMonitorLoad_(tsd.EndDateTime_.Value)
         End If

         If rd.RATASummaryData IsNot Nothing Then
            For Each rsd As RATASummaryData In rd.RATASummaryData
               bPass = bPass AndAlso (Not String.IsNullOrEmpty(rsd.BiasAdjustmentFactor))
               bAPSPass = bAPSPass OrElse (rsd.APSIndicator = XmlQACert.IndicatorType.Y)

               'Get the maximum relative accuracy
               If Not dMaxRelAcc.HasValue OrElse (rsd.RelativeAccuracy_.HasValue AndAlso rsd.RelativeAccuracy_.Value > dMaxRelAcc.Value) Then

                  ' The first summary always sets the maximum, even when its value is blank; after
                  ' that only a larger value replaces it. Example: values 7.2, blank, 9.1 give
                  ' 9.1. A blank first value is replaced by the next summary, because the maximum
                  ' then has no value.
                  dMaxRelAcc = rsd.RelativeAccuracy_
               End If

               'Get the maximum BAF
               dMeanDiffPass = rsd.OperatingLevelCode = XmlQACert.OperatingLevelCodeType.Normal OrElse mld Is Nothing
               ' A summary counts toward the maximum BAF when it is at the normal level or no load
               ' record was found. A Low, Mid or High summary counts only if the plan names that
               ' level as its normal level, or as its second level with the second-normal
               ' indicator Y. Example: plan normal High, second Mid with indicator Y; of summaries
               ' Low, Mid and High, only Mid and High count.
               If Not dMeanDiffPass AndAlso mld IsNot Nothing Then
                  Select Case rsd.OperatingLevelCode
                     Case XmlQACert.OperatingLevelCodeType.Low
                        dMeanDiffPass = mld.NormalLevelCode = XmlMonPlan.LevelCodeType.Low OrElse (mld.SecondNormalIndicator = XmlMonPlan.IndicatorType.Y AndAlso mld.SecondLevelCode = XmlMonPlan.LevelCodeType.Low)
                     Case XmlQACert.OperatingLevelCodeType.Mid
                        dMeanDiffPass = mld.NormalLevelCode = XmlMonPlan.LevelCodeType.Mid OrElse (mld.SecondNormalIndicator = XmlMonPlan.IndicatorType.Y AndAlso mld.SecondLevelCode = XmlMonPlan.LevelCodeType.Mid)
                     Case XmlQACert.OperatingLevelCodeType.High
                        dMeanDiffPass = mld.NormalLevelCode = XmlMonPlan.LevelCodeType.High OrElse (mld.SecondNormalIndicator = XmlMonPlan.IndicatorType.Y AndAlso mld.SecondLevelCode = XmlMonPlan.LevelCodeType.High)
                  End Select

               End If

               ' Uses the same first-summary rule as relative accuracy. A blank BAF on the first
               ' counted summary is therefore replaced by the next counted one.
               If dMeanDiffPass Then
                  If Not dMaxBAF.HasValue OrElse (rsd.BiasAdjustmentFactor_.HasValue AndAlso rsd.BiasAdjustmentFactor_.Value > dMaxBAF.Value) Then
                     dMaxBAF = rsd.BiasAdjustmentFactor_
                  End If
               End If

               'Check the mean difference
               dMeanDiffPass = rsd.RelativeAccuracy_.HasValue AndAlso rsd.RelativeAccuracy_.Value <= CONST_FreqLimit_RA
               ' A summary meets the limit when its relative accuracy is at or below the frequency
               ' limit. Otherwise the system type decides whether a low-emitter mean-difference
               ' alternative can rescue it. Gas, NOxE and NOxP have no alternative, and any type
               ' not listed keeps the failure.
               If Not dMeanDiffPass Then
                  Select Case sys.SystemTypeCode
                     Case SystemTypeCodeType.Gas, SystemTypeCodeType.NOxE, SystemTypeCodeType.NOxP
                        'These do not need a mean difference
                     Case SystemTypeCodeType.NOx 'NOx
                        ' For NOx the alternative needs both a low mean reference value and a
                        ' small absolute mean difference. A missing value in either step fails.
                        dMeanDiffPass = rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_lbmmBtu
                        If dMeanDiffPass Then
                           dMeanDiffPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_lbmmBtu
                        End If

                     Case SystemTypeCodeType.NOxC, SystemTypeCodeType.SO2 'NOxC, SO2
                        ' NOxC and SO2 use the same two-step test as NOx, with the ppm thresholds.
                        dMeanDiffPass = rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_ppm
                        If dMeanDiffPass Then
                           dMeanDiffPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_ppm
                        End If

                     Case SystemTypeCodeType.Flow
                        ' All three values are needed to convert to velocities, so a missing one
                        ' fails the alternative.
                        If Not rsd.MeanRATAReferenceValue_.HasValue OrElse Not rsd.MeanDifference_.HasValue OrElse Not rsd.StackArea_.HasValue Then
                           dMeanDiffPass = False
                        Else
                           Dim dRefVel As Decimal, dRata As Decimal
                           ' The reference value and mean difference in scfh become ft/s over
                           ' 3600 times the stack area; the velocity is compared with 10 and the
                           ' difference with 1.5. Above 10 this alternative cannot pass. Example:
                           ' reference 90,000, difference 27,000 and area 5 give 5 and 1.5, which
                           ' passes.
                           dRefVel = rsd.MeanRATAReferenceValue_.Value / (3600 * rsd.StackArea_.Value)
                           dRata = rsd.MeanDifference_.Value / (3600 * rsd.StackArea_.Value)
                           If dRefVel <= CONST_LowEmitter_fps Then
                              dMeanDiffPass = Math.Abs(dRata) <= CONST_FreqLimit_APS_Flow
                           Else
                              dMeanDiffPass = False
                           End If
                        End If

                     ' CO2, O2 and the moisture types use only the absolute mean difference, with
                     ' no reference-value condition.
                     Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2
                        dMeanDiffPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_CO2O2

                     Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM
                        dMeanDiffPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_H2O

                  End Select

               End If
               ' One summary outside the limits makes this False for the whole test. The 4QTRS and
               ' 2QTRS frequency checks below rely on that.
               bMaxRelAccValid = bMaxRelAccValid AndAlso dMeanDiffPass

               If rsd.RATARunData IsNot Nothing Then
                  'Get the maximum run dates for the RATA
                  For Each rrd As RATARunData In rsd.RATARunData
                     ' Collects the earliest begin and latest end across every run of every
                     ' summary, used or not. A blank time never replaces a set one. A blank on the
                     ' first run leaves the value unset until a later run supplies one.
                     If Not tBeginDate.HasValue OrElse (rrd.BeginDateTime_.HasValue AndAlso rrd.BeginDateTime_.Value < tBeginDate.Value) Then tBeginDate = rrd.BeginDateTime_
                     If Not tEndDate.HasValue OrElse (rrd.EndDateTime_.HasValue AndAlso rrd.EndDateTime_.Value > tEndDate.Value) Then tEndDate = rrd.EndDateTime_
                  Next
               End If
            Next
         End If

         'Verify the beginning/end times
         If Not tsd.BeginDateTime_.HasValue Then
            ' The reported begin time must equal the earliest run begin exactly. A blank is
            ' reported here, and the comparison with the runs is skipped.
            sErr = String.Format("Beginning times cannot be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0435", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf Not tBeginDate.HasValue OrElse tBeginDate.Value <> tsd.BeginDateTime_.Value Then
            sErr = String.Format("Beginning time is inconsistent with RATA run times for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0436", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
         ' The end time follows the same rule against the latest run end. A test with no runs
         ' fails the consistency branch whenever its end time is set.
         If Not tsd.EndDateTime_.HasValue Then
            sErr = String.Format("End times cannot be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0437", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf Not tEndDate.HasValue OrElse tEndDate.Value <> tsd.EndDateTime_.Value Then
            sErr = String.Format("End time is inconsistent with RATA run times for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0438", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         'Verify Test Result Code
         Dim bResultInconsistent As Boolean = False
         ' Checks the result code against the summaries. FAILED is inconsistent when every summary
         ' has a BAF. PASSED is inconsistent when any summary lacks one or any claims APS. PASSAPS
         ' is inconsistent when every summary has a BAF and none claims APS. Example: two
         ' summaries both with a BAF, one with APS Y, accept PASSAPS but not PASSED or FAILED.
         ' Other codes are not checked here.
         Select Case tsd.TestResultCode
            Case XmlQACert.TestSummaryTestResultCodeType.FAILED : bResultInconsistent = bPass
            Case XmlQACert.TestSummaryTestResultCodeType.PASSED : bResultInconsistent = Not bPass OrElse bAPSPass
            Case XmlQACert.TestSummaryTestResultCodeType.PASSAPS : bResultInconsistent = bPass AndAlso Not bAPSPass
         End Select
         If bResultInconsistent Then
            sErr = String.Format("Test result '{0}' is inconsistent with load summaries for test '{1}' system '{2}'.", tsd.TestResultCode, tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0439", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         'Check array sizes
         Dim rata_loads As Integer = 0, sum_loads As Integer = 0
         ' The declared load level count must equal the number of summary records. A blank count
         ' counts as zero, so a blank count with no summaries passes.
         If rd.NumberOfLoadLevels_.HasValue Then rata_loads = Convert.ToInt32(rd.NumberOfLoadLevels_.Value)
         If rd.RATASummaryData IsNot Nothing Then sum_loads = rd.RATASummaryData.Count
         If rata_loads <> sum_loads Then
            sErr = String.Format("The load level count {0} does not match the number of summary records {1} for test '{2}' system '{3}'.", rata_loads, sum_loads, tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0440", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         'Verify that there is a Relative Accuracy and BAF corresponding to this test
         If tsd.TestResultCode = TestSummaryTestResultCodeType.ABORTED AndAlso rd.RelativeAccuracy_.HasValue Then
            ' Test-level relative accuracy must be blank for ABORTED. Otherwise it must equal the
            ' largest summary value. It must also be blank exactly when that maximum is blank; the
            ' HasValue comparison catches one side set and the other blank.
            sErr = String.Format("Relative Accuracy for test '{0}' must be blank for a test result of {1}.", tsd.TestNumber, FirstEnumName(tsd.TestResultCode))
            RaiseMessage(SeverityLevel.Warning, "BQAM-0441", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf (rd.RelativeAccuracy_.HasValue AndAlso dMaxRelAcc.HasValue AndAlso rd.RelativeAccuracy_.Value <> dMaxRelAcc.Value) _
                OrElse rd.RelativeAccuracy_.HasValue <> dMaxRelAcc.HasValue Then
            sErr = String.Format("Relative Accuracy for test is inconsistent with load summaries for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0442", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         ' The overall BAF follows the same pattern. Here FAILED is the result that requires a
         ' blank, and the comparison is against the maximum over the counted summaries.
         If tsd.TestResultCode = TestSummaryTestResultCodeType.FAILED AndAlso rd.OverallBiasAdjustmentFactor_.HasValue Then
            sErr = String.Format("BAF for test '{0}' must be blank for a test result of {1}.", tsd.TestNumber, FirstEnumName(tsd.TestResultCode))
            RaiseMessage(SeverityLevel.Warning, "BQAM-0443", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf (rd.OverallBiasAdjustmentFactor_.HasValue AndAlso dMaxBAF.HasValue AndAlso rd.OverallBiasAdjustmentFactor_.Value <> dMaxBAF.Value) _
                OrElse rd.OverallBiasAdjustmentFactor_.HasValue <> dMaxBAF.HasValue Then
            sErr = String.Format("BAF for test is inconsistent with load summaries for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0444", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         ' These flags choose one frequency rule in the chain below, which stops at the first true
         ' condition. A failed test with a code, an ozone-season plan without OS, or an RB system
         ' without 8QTRS is reported without reaching the flow or gas code rules.
         Dim bRATAFailed As Boolean = tsd.TestResultCode = TestSummaryTestResultCodeType.FAILED
         Dim bIsOzone As Boolean = (Not mp Is Nothing) AndAlso (mp.ReportsOzoneSeasonOnly_)
         Dim bIsGasRATA As Boolean = (Not sys Is Nothing AndAlso sys.SystemDesignationCode = SystemDesignationCodeType.RB)
         Dim bIsFlow As Boolean = (Not sys Is Nothing AndAlso sys.SystemTypeCode = SystemTypeCodeType.Flow)

         If bRATAFailed AndAlso rd.RATAFrequencyCode <> RATAFrequencyCodeType.Blank Then
            sErr = String.Format("Frequency code for test '{0}' must be blank.", tsd.TestNumber)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0445", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf bIsOzone AndAlso rd.RATAFrequencyCode <> RATAFrequencyCodeType.OS Then
            sErr = String.Format("Test '{0}' must report a frequency of OS for ozone season only reporting.", tsd.TestNumber)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0446", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf bIsGasRATA AndAlso rd.RATAFrequencyCode <> RATAFrequencyCodeType.EIGHTQUARTERS Then
            sErr = String.Format("Test '{0}' is for a non-redundant backup system '{1}' and should report a frequency of 8QTRS.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Warning, "BQAM-0447", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         ElseIf bIsFlow Then
            'Check flow-specific frequency codes
            Dim dLevelCount As Integer = Convert.ToInt32(rd.NumberOfLoadLevels_.GetValueOrDefault)
            ' A blank load level count becomes 0, which makes ALTSL fail. The all-normal flag is
            ' True when every summary is at the normal level, and also when there are no summaries
            ' at all.
            Dim bAllNormal As Boolean = True
            If rd.RATASummaryData IsNot Nothing Then
               For Each rsd As RATASummaryData In rd.RATASummaryData
                  bAllNormal = bAllNormal AndAlso (rsd.OperatingLevelCode = XmlQACert.OperatingLevelCodeType.Normal)
               Next
            End If

            Select Case rd.RATAFrequencyCode
               Case XmlQACert.RATAFrequencyCodeType.ALTSL
                  ' ALTSL is accepted only with exactly one load level and at least one summary
                  ' not at the normal level. Example: one summary at High with a count of 1
                  ' passes, and one summary at Normal fails.
                  If bAllNormal OrElse dLevelCount <> 1 Then
                     sErr = String.Format("Frequency code ALTSL for test '{0}' only applies to single load flow RATAs.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0448", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               ' 4QTRS needs every summary within the relative-accuracy or mean-difference limits
               ' gathered in the summary loop. 2QTRS is the reverse and is rejected when all
               ' summaries are within them.
               Case XmlQACert.RATAFrequencyCodeType.FOURQUARTERS
                  If Not bMaxRelAccValid Then
                     sErr = String.Format("Frequency code 4QTRS for test '{0}' is inconsistent with relative accuracies.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0449", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Case XmlQACert.RATAFrequencyCodeType.TWOQUARTERS
                  If bMaxRelAccValid Then
                     sErr = String.Format("Frequency code 2QTRS for test '{0}' is inconsistent with relative accuracies.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0450", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               ' A blank code is accepted only for a FAILED result. Any code not matched above is
               ' outside the flow rule set.
               Case XmlQACert.RATAFrequencyCodeType.Blank
                  If Not bRATAFailed Then
                     sErr = String.Format("A blank frequency code for test '{0}' is inconsistent with a passed RATA.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0451", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Case Else
                  sErr = String.Format("Frequency code for test '{0}' is not a valid flow RATA frequency for system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                  RaiseMessage(SeverityLevel.Warning, "BQAM-0452", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
            End Select

         Else
            ' Non-flow systems use the same 4QTRS, 2QTRS and blank rules but have no ALTSL option,
            ' so ALTSL lands in the invalid-code branch.
            Select Case rd.RATAFrequencyCode
               Case XmlQACert.RATAFrequencyCodeType.FOURQUARTERS
                  If Not bMaxRelAccValid Then
                     sErr = String.Format("Frequency code 4QTRS for test '{0}' is inconsistent with relative accuracies.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0453", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Case XmlQACert.RATAFrequencyCodeType.TWOQUARTERS
                  If bMaxRelAccValid Then
                     sErr = String.Format("Frequency code 2QTRS for test '{0}' is inconsistent with relative accuracies.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0454", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Case XmlQACert.RATAFrequencyCodeType.Blank
                  If Not bRATAFailed Then
                     sErr = String.Format("A blank frequency code for test '{0}' is inconsistent with a passed RATA.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Warning, "BQAM-0455", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Case Else
                  sErr = String.Format("Frequency code for test '{0}' is not a valid gas RATA frequency.", tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Warning, "BQAM-0456", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
            End Select

         End If 'gas system things
      End If

      'Check qualification data
      pQual = Nothing
      ' Qualification records are allowed only for flow systems. pQual is set only in the flow
      ' branch and drives both the checks that follow and the single-load rule further down.
      Select Case sys.SystemTypeCode   'System-specific checks on the qualification data
         Case Is = SystemTypeCodeType.Flow
            If Not tsd.TestQualificationData Is Nothing Then
               ' More than one record is an error, but the first one is still taken so its
               ' contents are checked as well.
               If tsd.TestQualificationData.Count > 1 Then
                  pQual = tsd.TestQualificationData(0) 'We will use it in the next set of checks
                  sErr = String.Format("RATA test '{0}' has more than one one Qualification data record.", tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0457", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               ElseIf tsd.TestQualificationData.Count = 1 Then
                  pQual = tsd.TestQualificationData(0)
                  If pQual Is Nothing Then
                     sErr = String.Format("Qualification data is unreadable for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0458", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If

               End If
            End If
         Case Else
            ' For any other system type a qualification record is an error. pQual stays Nothing,
            ' so the qualification checks below are skipped.
            If Not tsd.TestQualificationData Is Nothing AndAlso tsd.TestQualificationData.Count > 0 Then
               sErr = String.Format("Gas RATA for test '{0}' cannot have a Qualification Data record.", tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0459", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If

      End Select

      If pQual IsNot Nothing Then
         'All system types
         If pQual.TestClaimCode = XmlQACert.TestClaimCodeType.SINGLELOAD Then
            ' A single-load claim needs a data collection period and load percentages. Any other
            ' claim must leave both blank.
            If Not pQual.BeginDate_.HasValue OrElse Not pQual.EndDate_.HasValue Then
               sErr = String.Format("Single Load Claim qualification for test '{0}' must have a data collection period.", tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0460", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            Else
               ' A begin date after the end date is reported, and the lockout rule below still
               ' runs on the end date.
               If pQual.BeginDate_.Value > pQual.EndDate_.Value Then
                  sErr = String.Format("Data collection period for Single Load Claim for test '{0}' is inconsistent.", tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0461", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If
               ' New qualification lockout rule per eDocket #58113
               If tsd.BeginDateTime_.HasValue Then
                  ' Only the date part of the test begin is used, so the time of day does not move
                  ' the 21-day window.
                  Dim dtTestDate As Date = tsd.BeginDateTime_.Value.Date
                  Dim dtQualEndDate As Date = pQual.EndDate_.Value
                  ' We want to allow quarters that are incomplete
                  ' at the time the RATA is performed.  An example would be:
                  ' Single Claim qualification end date is 11/15 and
                  ' the RATA is performed on 11/20.
                  ' (https://eqsgateway.epa.gov/BreezeHelpFiles/Breeze/Troubleshooters_CEM/Error_-_Single_claim_qualification_data_for_RATA.htm
                  Dim dtCurrentQuarterStartDate As Date = GetFirstDateInQuarter(dtTestDate)
                  ' The day before the quarter starts is the last day of the previous quarter.
                  Dim dtYesterday As Date = dtCurrentQuarterStartDate.AddDays(-1)
                  Const LockDays As Integer = 21
                  ' Lockout occurs if dtTestDate - pQual.EndDate > LockDays
                  ' The only tricky part is that we want
                  ' to allow for incomplete quarters.
                  If (dtQualEndDate <> dtYesterday) AndAlso (dtQualEndDate < dtTestDate.AddDays(-LockDays)) Then
                     sErr = String.Format("Data collection period for Single Load Claim for test '{0}' must end no more than 21 days prior to RATA.", tsd.TestNumber)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0462", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               End If
               'End New qualification lockout rule
            End If

            ' All three percentages must be present. The sum and maximum are computed only then,
            ' so GetValueOrDefault below never supplies a zero.
            If Not pQual.HighLoadPercentage_.HasValue OrElse Not pQual.MidLoadPercentage_.HasValue OrElse Not pQual.LowLoadPercentage_.HasValue Then
               sErr = String.Format("Single Load Claim qualification for test '{0}' must have load usage data.", tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0463", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            Else
               Dim dMaxPct As Decimal = 0, dTotPct As Decimal
               ' The sum may differ from 100 by at most 0.1, and one level must carry at least 85.
               ' Example: 60, 25 and 15 sum to 100, but the maximum of 60 fails the 85 rule. 90, 6
               ' and 4 pass both rules. 50.05, 30 and 20 sum to 100.05 and pass the sum test.
               dTotPct = pQual.HighLoadPercentage_.GetValueOrDefault + pQual.MidLoadPercentage_.GetValueOrDefault + pQual.LowLoadPercentage_.GetValueOrDefault
               If pQual.HighLoadPercentage_.GetValueOrDefault > dMaxPct Then dMaxPct = pQual.HighLoadPercentage_.GetValueOrDefault
               If pQual.MidLoadPercentage_.GetValueOrDefault > dMaxPct Then dMaxPct = pQual.MidLoadPercentage_.GetValueOrDefault
               If pQual.LowLoadPercentage_.GetValueOrDefault > dMaxPct Then dMaxPct = pQual.LowLoadPercentage_.GetValueOrDefault

               If dTotPct < 99.9 OrElse dTotPct > 100.1 Then
                  sErr = String.Format("Load usage of Qualification data for test '{0}' does not equal 100%.", tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0464", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If

               If dMaxPct < 85 Then
                  sErr = String.Format("Single load claim for test '{0}' requires 85% usage at one load level.", tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0465", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If

            End If

         Else
            ' Without a single-load claim, the period and the percentage fields must all be blank.
            ' The percentages are tested through their text properties, so any non-empty text is
            ' rejected even when it is not a number.
            If pQual.BeginDate_.HasValue OrElse pQual.EndDate_.HasValue Then
               sErr = String.Format("Data collection period for qualification of test '{0}' must be blank.", tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0466", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If

            If Not String.IsNullOrEmpty(pQual.HighLoadPercentage) OrElse Not String.IsNullOrEmpty(pQual.MidLoadPercentage) OrElse Not String.IsNullOrEmpty(pQual.LowLoadPercentage) Then
               sErr = String.Format("Percentage data for qualification of test '{0}' must be blank.", tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0467", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If

         End If 'qual claims

      End If 'qual data

      'System-specific checks
      If rd IsNot Nothing AndAlso sys IsNot Nothing Then
         ' Load level counts are checked only when the RATA data was readable. A blank count skips
         ' the flow branch entirely.
         Select Case sys.SystemTypeCode
            Case Is = SystemTypeCodeType.Flow
               If rd.NumberOfLoadLevels_.HasValue Then
                  ' A one-level flow RATA is accepted when its first summary is at the normal
                  ' level or the qualification claim is SINGLELOAD or SINGLELOAD_QUAL. Otherwise
                  ' multiple levels are required.
                  If rd.NumberOfLoadLevels_.Value = 1 Then
                     Dim bNormalLoad As Boolean = (rd.RATASummaryData IsNot Nothing) AndAlso (rd.RATASummaryData.Count > 0) AndAlso (rd.RATASummaryData(0).OperatingLevelCode = XmlQACert.OperatingLevelCodeType.Normal)
                     Dim bCurrentQual As Boolean = (pQual IsNot Nothing) AndAlso (pQual.TestClaimCode = XmlQACert.TestClaimCodeType.SINGLELOAD OrElse pQual.TestClaimCode = XmlQACert.TestClaimCodeType.SINGLELOAD_QUAL)
                     If Not (bNormalLoad OrElse bCurrentQual) Then
                        sErr = String.Format("Flow RATA test '{0}' for system '{1}' must be done at multiple load levels.", tsd.TestNumber, tsd.MonitoringSystemID)
                        RaiseMessage(SeverityLevel.Error, "BQAM-0468", sErr)
                        If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                        Passed = False
                     End If

                  ElseIf rd.NumberOfLoadLevels_.Value < 1 OrElse rd.NumberOfLoadLevels_.Value > 3 Then
                     ' A count of one was handled above, so any count outside one to three reaches
                     ' this branch. Flow RATAs may use one to three levels, while non-flow systems
                     ' below accept only one.
                     sErr = String.Format("The RATA load level count for test '{0}' is inconsistent for the system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0469", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               End If

            Case Else
               If rd.NumberOfLoadLevels_.HasValue AndAlso rd.NumberOfLoadLevels_.Value <> 1 Then
                  sErr = String.Format("The RATA load level count for test '{0}' is inconsistent for the system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0470", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If

         End Select

      End If

      'Other required non-blank fields
      If String.IsNullOrEmpty(tsd.TestNumber) Then
         ' From here on are field rules on the test record itself. Each failure is recorded and
         ' checking continues.
         sErr = String.Format("Test Number cannot be blank for system '{0}'.", tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0471", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If tsd.TestReasonCode = TestReasonCodeType.Blank Then
         sErr = String.Format("Test reason code cannot be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0476", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      ' Component ID, span scale, description, year and quarter must all be blank on a RATA. Some
      ' of these use the Info severity in the conflict list while still making the result False.
      If Not String.IsNullOrEmpty(tsd.ComponentID) Then
         sErr = String.Format("Component system ID must be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0473", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Info, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If tsd.SpanScaleCode <> XmlQACert.SpanScaleCodeType.Blank Then
         sErr = String.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0474", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Info, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If Not String.IsNullOrEmpty(tsd.TestDescription) Then
         sErr = String.Format("Test description must be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0475", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Info, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      ' A non-blank result must not be INCOMPLETE, Discontinued or NOLONGERAPPLICABLE; any other
      ' code passes here.
      If tsd.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType.Blank Then
         Select Case tsd.TestResultCode
            Case XmlQACert.TestSummaryTestResultCodeType.INCOMPLETE, XmlQACert.TestSummaryTestResultCodeType.Discontinued, XmlQACert.TestSummaryTestResultCodeType.NOLONGERAPPLICABLE
               sErr = String.Format("Test result '{0}' is not a valid RATA entry for test '{1}' system '{2}'.", FirstEnumName(tsd.TestResultCode), tsd.TestNumber, tsd.MonitoringSystemID)
               RaiseMessage(SeverityLevel.Warning, "BQAM-0477", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Info, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
         End Select

      Else
         sErr = String.Format("Test result must not be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0478", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Info, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False

      End If

      If Not String.IsNullOrEmpty(tsd.Year) Then
         sErr = String.Format("Year must be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0479", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If Not String.IsNullOrEmpty(tsd.Quarter) Then
         sErr = String.Format("Quarter must be blank for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0480", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      'Go ahead and also check the run data. Operating load summaries are checked within.
      If rd IsNot Nothing AndAlso rd.RATASummaryData IsNot Nothing Then
         ' Each load summary is checked by CheckRATAOneSummary, and And keeps every summary
         ' checked after a failure. Protocol gases are then checked once for the whole test,
         ' because the gases required depend on the reference methods of all summaries together.
         For Each rsd As RATASummaryData In rd.RATASummaryData
            Passed = Passed And CheckRATAOneSummary(mp, tsd, rsd, usp, sys, errors)
         Next
      End If

      'Check the protocol gasses
      Passed = Passed And CheckProtocolGasses(mp, usp, sys, tsd, rd, tsd.ProtocolGasData, errors)

      'Check the data on the Air Emission Testing Body used for the RATA test
      If tsd.AirEmissionTestingData Is Nothing OrElse tsd.AirEmissionTestingData.Count = 0 Then
         ' A missing testing-body list is a warning. When records exist, each non-null one is
         ' checked by CheckAETBRecord.
         sErr = String.Format("No Air Emission Testing Body information found for test '{0}' system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
         RaiseMessage(SeverityLevel.Warning, "BQAM-0530", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      Else
         For Each aetb As AirEmissionTestingData In tsd.AirEmissionTestingData
            If aetb IsNot Nothing Then Passed = Passed And CheckAETBRecord(mp, tsd, aetb, usp, sys, errors)
         Next
      End If

      Return Passed
   End Function

   ''' <summary>
   ''' Checks one load-level summary: its runs, run numbering and timing, the operating level
   ''' against the plan, and the reference method. It also compares the reported statistics with
   ''' values recomputed from the used runs. The APS decision and BAF checks depend on the
   ''' recomputed relative accuracy and mean difference. Flow run details go through CheckFlowRun.
   ''' </summary>
   Private Function CheckRATAOneSummary(ByVal mp As MonitoringPlan, ByVal tsd As TestSummaryData, ByVal rsd As RATASummaryData, ByVal usp As IUnitStackPipe, _
            ByVal sys As MonitoringSystemData, ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""
      Dim lRunList As New List(Of RATARunData)
      Dim bFlowRunData As Boolean = False, bDiluentMethod As Boolean = False, bRectDuctWAF As Boolean = False
      Dim bUsesWAF As Boolean = False
      ' The reference method decides which optional parts apply. M2F and M2G have flow run data
      ' and need diluent and stack info. M2FJ, M2FH, M2GJ, M2GH and M2J add wall effects. M2H has
      ' flow run data, wall effects and rectangular-duct traverse points but no diluent. D2H needs
      ' wall effects only. Any other method leaves all four flags False.
      Select Case rsd.ReferenceMethodCode
         Case RefMethodCodeType.M2F, RefMethodCodeType.M2G
            bFlowRunData = True
            bDiluentMethod = True

         Case RefMethodCodeType.M2FJ, RefMethodCodeType.M2FH, RefMethodCodeType.M2GJ, RefMethodCodeType.M2GH, RefMethodCodeType.M2J
            bFlowRunData = True
            bUsesWAF = True
            bDiluentMethod = True

         Case RefMethodCodeType.M2H
            bFlowRunData = True
            bRectDuctWAF = True
            bUsesWAF = True

         Case RefMethodCodeType.D2H
            bUsesWAF = True

      End Select

      'Check each run, and while we are at it, get a list of operating runs.
      Dim dicRuns As New Dictionary(Of Integer, RATARunData)
      Dim bGapInSequence As Boolean = False
      ' The minimum minutes for a used run. Flow systems use the flow value; all others use the
      ' gas value, including when sys is Nothing.
      Dim tRATADur As Decimal = CONST_RunTime_Min_Gas
      If Not sys Is Nothing AndAlso sys.SystemTypeCode = SystemTypeCodeType.Flow Then tRATADur = CONST_RunTime_Min_Flow
      If rsd.RATARunData IsNot Nothing Then
         For Each rrd As RATARunData In rsd.RATARunData
            Dim bActive As Boolean = False
            ' A run with any blank required field is reported and never counts as used. It is
            ' still entered under its run number for the sequence check.
            If Not rrd.BeginDateTime_.HasValue OrElse Not rrd.EndDateTime_.HasValue _
               OrElse Not rrd.CemValue_.HasValue OrElse Not rrd.RATAReferenceValue_.HasValue _
               OrElse Not rrd.GrossUnitLoad_.HasValue OrElse rrd.RunStatusCode = XmlQACert.RunStatusCodeType.Blank Then
               sErr = String.Format("RATA run data for test '{0}' load '{1}' run {2} cannot have any blank entries.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0481", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            Else
               ' Only USED runs that are long enough reach lRunList, the sole input to the
               ' recomputed statistics. Runs that are too short are errors and do not count.
               If rrd.RunStatusCode = XmlQACert.RunStatusCodeType.USED Then
                  If rrd.RunDuration.Value.TotalMinutes < tRATADur Then
                     sErr = String.Format("RATA run {0} for test '{1}' load '{2}' is not {3} minutes long.", rrd.RunNumber, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), tRATADur)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0482", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  Else
                     bActive = True
                     lRunList.Add(rrd)
                  End If
               End If
            End If

            ' Run numbers are converted to integers for the sequence check. A number that cannot
            ' be converted throws, which ends checking back in CheckRATAs.
            If Not dicRuns.ContainsKey(Convert.ToInt32(rrd.RunNumber)) Then
               dicRuns.Add(Convert.ToInt32(rrd.RunNumber), rrd)
            Else
               sErr = String.Format("Duplicate run number {0} found for RATA test '{1}' load '{2}'.", rrd.RunNumber, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0483", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If

            'Check the flow-specific parts of the run
            If bFlowRunData Then
               ' Used runs must carry flow details, which CheckFlowRun checks, and their reference
               ' value must equal the flow run's average stack flow rate. Unused runs must carry
               ' no flow details.
               Dim frrd As XmlQACert.FlowRATARunData = rrd.FlowRATARunData
               If bActive Then
                  Passed = Passed And CheckFlowRun(mp, tsd, rsd, rrd, bUsesWAF, frrd, usp, sys, errors)
                  ' Both sides default to zero when blank, so two blanks compare equal here. Blank
                  ' flow fields are reported by CheckFlowRun instead.
                  If frrd IsNot Nothing AndAlso rrd.RATAReferenceValue_.GetValueOrDefault <> frrd.AverageStackFlowRate_.GetValueOrDefault Then
                     sErr = String.Format("Reference value for RATA test '{0}' load '{1}' run {2} is inconsistent with Flow run results.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0531", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               Else
                  If Not frrd Is Nothing Then
                     sErr = String.Format("Flow run data for RATA test '{0}' load '{1}' run {2} should not be reported for unused runs.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
                     RaiseMessage(SeverityLevel.Error, "BQAM-0486", sErr)
                     If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                     Passed = False
                  End If
               End If
            End If
         Next
      End If

      'Verify sequence, times and gaps
      For nStart As Integer = 0 To dicRuns.Count - 2
         ' Run numbers must be exactly 1 to N for N distinct runs. This loop checks 1 to N-1, each
         ' run's own times and its overlap with the next run; the block after it checks N.
         ' Example: runs 1, 2 and 4 give N = 3, so 1 and 2 pass here and then 3 is missing below.
         ' Runs 0, 1 and 2 also fail, because 3 is missing.
         Dim nStop As Integer = nStart + 1
         If Not dicRuns.ContainsKey(nStop) Then
            bGapInSequence = True
            sErr = String.Format("Run numbers for RATA test '{0}' load '{1}' are not sequential.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            Exit For
         Else
            Dim rrd As RATARunData = dicRuns(nStop)
            ' A run may not start after it ends, and may not end after the next run starts. Runs
            ' that meet at the same instant are allowed.
            If rrd.BeginDateTime_.HasValue AndAlso rrd.EndDateTime_.HasValue AndAlso rrd.BeginDateTime_.Value > rrd.EndDateTime_.Value Then
               bGapInSequence = True
               sErr = String.Format("Run times for RATA test '{0}' load '{1}' run {2} are inconsistent.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), nStop)
               Exit For
            End If
            If dicRuns.ContainsKey(nStop + 1) Then
               Dim rrd_strt As RATARunData = dicRuns(nStop + 1)
               If rrd.EndDateTime_.HasValue AndAlso rrd_strt.BeginDateTime_.HasValue AndAlso rrd.EndDateTime_.Value > rrd_strt.BeginDateTime_.Value Then
                  bGapInSequence = True
                  sErr = String.Format("Run times for RATA test '{0}' load '{1}' runs {2} and {3} are inconsistent.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), nStop, nStop + 1)
                  Exit For
               End If
            End If
         End If

      Next
      ' The highest number N is checked separately because the loop stops before it. With no runs,
      ' this is skipped and nothing is raised.
      If dicRuns.Count > 0 Then
         Dim nStop As Integer = dicRuns.Count
         If Not dicRuns.ContainsKey(nStop) Then
            bGapInSequence = True
            sErr = String.Format("Run numbers for RATA test '{0}' load '{1}' are not sequential.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         Else
            Dim rrd As RATARunData = dicRuns(nStop)
            If rrd.BeginDateTime_.HasValue AndAlso rrd.EndDateTime_.HasValue AndAlso rrd.BeginDateTime_.Value > rrd.EndDateTime_.Value Then
               bGapInSequence = True
               sErr = String.Format("Run times for RATA test '{0}' load '{1}' run {2} are inconsistent.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), nStop)
            End If
         End If

      End If
      ' All sequence and timing problems share this one message code and are raised once.
      If bGapInSequence Then
         RaiseMessage(SeverityLevel.Error, "BQAM-0487", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      ' Statistics are recomputed only from the used runs gathered above, so blank, unused and
      ' short runs do not affect the means.
      Dim tEndDate As Date?, dtstOperating As RATARunDataStatSummary
      tEndDate = tsd.EndDateTime_
      dtstOperating = RATARunDataListSummarized(lRunList)

      'Make sure the operating level code matches what is in the monitoring plan.
      If rsd.OperatingLevelCode = XmlQACert.OperatingLevelCodeType.Normal Then
         ' A normal-level summary is allowed only for a peaking unit. The unit needs a PEAK or
         ' PEAK_ONLY_BACKUP_SYSTEM qualification whose dates include the test end time, with both
         ' bounds inclusive. No qualification list, or no end time, means the unit is treated as
         ' not peaking.
         Dim ld As MonitoringQualificationData = Nothing
         Dim bIsPeakingUnit As Boolean = False
         If usp.MonitoringQualificationData() Is Nothing OrElse Not tEndDate.HasValue Then
            bIsPeakingUnit = False
         Else
            For Each ld In usp.MonitoringQualificationData()
               If (ld.QualificationTypeCode = XmlMonPlan.QualTypeCodeType.PEAK OrElse ld.QualificationTypeCode = XmlMonPlan.QualTypeCodeType.PEAK_ONLY_BACKUP_SYSTEM) _
               AndAlso tEndDate.Value >= ld.BeginDate AndAlso tEndDate.Value <= ld.EndDate_ Then
                  bIsPeakingUnit = True
                  Exit For 'We have a match, and further info is outside of this loop
               End If
            Next
         End If

         If Not bIsPeakingUnit Then
            sErr = String.Format("Normal load operating level for RATA test '{0}' is only allowed for peaking units.", tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0488", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      Else
         Dim malMonitorLoad As MonitoringLoadData = Nothing
         If tEndDate.HasValue Then
            malMonitorLoad = usp.FindMonitorLoad_(tEndDate.Value)
         End If

         ' The level is recomputed only when the load record has both bounds and the summary has
         ' an average load; otherwise nothing is checked.
         If malMonitorLoad IsNot Nothing AndAlso malMonitorLoad.UpperOperationBoundary_().HasValue AndAlso malMonitorLoad.LowerOperationBoundary_().HasValue _
              AndAlso rsd.AverageGrossUnitLoad_.HasValue Then
            Dim dBase As Decimal, dRange As Decimal, dOpLccalc As XmlQACert.OperatingLevelCodeType
            dBase = malMonitorLoad.LowerOperationBoundary_().Value
            dRange = malMonitorLoad.UpperOperationBoundary_().Value - malMonitorLoad.LowerOperationBoundary_().Value
            dOpLccalc = XmlQACert.OperatingLevelCodeType.Normal
            ' Low covers loads up to 30% of the range above the lower bound, Mid up to 60%, and
            ' High the rest. Example: bounds 100 and 400 give a range of 300, so a load of 190 is
            ' Low, 250 is Mid and 300 is High. A boundary value such as 280 counts as Mid.
            If rsd.AverageGrossUnitLoad_.Value <= dBase + 0.3D * dRange Then
               dOpLccalc = XmlQACert.OperatingLevelCodeType.Low
            ElseIf rsd.AverageGrossUnitLoad_.Value <= dBase + 0.6D * dRange Then
               dOpLccalc = XmlQACert.OperatingLevelCodeType.Mid
            Else
               dOpLccalc = XmlQACert.OperatingLevelCodeType.High
            End If
            If rsd.OperatingLevelCode <> dOpLccalc Then
               sErr = String.Format("Load operating level '{0}' for RATA test '{1}' does not match recalculated value.", FirstEnumName(rsd.OperatingLevelCode), tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0489", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         End If

      End If
      'Same goes for reference method
      If rsd.ReferenceMethodCode = XmlQACert.RefMethodCodeType.BLANK Then
         sErr = String.Format("Reference method for RATA test '{0}' load level '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0490", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      Else
         ' Maps the plan's system type to the enum that IsRefCodeForSystem takes. Types not listed
         ' leave it empty and skip the method check.
         Dim sysType As SystemTypeCodeEnum?
         sysType = Nothing
         Select Case sys.SystemTypeCode
            Case SystemTypeCodeType.NOx : sysType = SystemTypeCodeEnum.NOx
            Case SystemTypeCodeType.NOxC : sysType = SystemTypeCodeEnum.NOxC
            Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2 : sysType = SystemTypeCodeEnum.CO2_O2
            Case SystemTypeCodeType.Flow : sysType = SystemTypeCodeEnum.Flow
            Case SystemTypeCodeType.SO2 : sysType = SystemTypeCodeEnum.SO2
            Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM : sysType = SystemTypeCodeEnum.H2O_H2OM
         End Select

         If sysType.HasValue AndAlso Not DataPrep_RATA.IsRefCodeForSystem(rsd.ReferenceMethodCode, sysType.Value) Then
            sErr = String.Format("Reference method for RATA test '{0}' is not a valid method for system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
            RaiseMessage(SeverityLevel.Error, "BQAM-0491", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If

      'The rest of the summary data is checked here
      If dtstOperating.MeanLoadValue.HasValue Then
         ' Each reported statistic is compared with the recomputed one only when both exist; a
         ' blank reported value is caught by its own check just after. Load is rounded to whole
         ' units, and the means, difference and deviation to three places, all with ties going
         ' away from zero.
         If rsd.AverageGrossUnitLoad_.HasValue AndAlso Round(dtstOperating.MeanLoadValue.Value, 0, MidpointRounding.AwayFromZero) <> rsd.AverageGrossUnitLoad_.Value Then
            sErr = String.Format("Average load for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0492", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.AverageGrossUnitLoad_.HasValue Then
         sErr = String.Format("Average load for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0493", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.MeanCEMValue.HasValue Then
         If rsd.MeanCEMValue_.HasValue AndAlso Round(dtstOperating.MeanCEMValue.Value, 3, MidpointRounding.AwayFromZero) <> rsd.MeanCEMValue_.Value Then
            sErr = String.Format("Average CEM response for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0494", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.MeanCEMValue_.HasValue Then
         sErr = String.Format("Average CEM response for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0495", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.MeanRefValue.HasValue Then
         If rsd.MeanRATAReferenceValue_.HasValue AndAlso Round(dtstOperating.MeanRefValue.Value, 3, MidpointRounding.AwayFromZero) <> rsd.MeanRATAReferenceValue_.Value Then
            sErr = String.Format("Average refererence value for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0496", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.MeanRATAReferenceValue_.HasValue Then
         sErr = String.Format("Average refererence value for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0497", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.MeanDifference.HasValue Then
         If rsd.MeanDifference_.HasValue AndAlso Round(dtstOperating.MeanDifference.Value, 3, MidpointRounding.AwayFromZero) <> rsd.MeanDifference_.Value Then
            sErr = String.Format("Average difference for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0498", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.MeanDifference_.HasValue Then
         sErr = String.Format("Average difference for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0499", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.StandardDeviation.HasValue Then
         If rsd.StandardDeviationDifference_.HasValue AndAlso Round(dtstOperating.StandardDeviation.Value, 3, MidpointRounding.AwayFromZero) <> rsd.StandardDeviationDifference_.Value Then
            sErr = String.Format("Standard deviation for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0500", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.StandardDeviationDifference_.HasValue Then
         sErr = String.Format("Standard deviation for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0501", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.ConfidenceCoefficient.HasValue Then
         ' The confidence coefficient and T value use default decimal rounding, which sends ties
         ' to the even digit. So 0.1245 rounds to 0.124 here, where the means above would give
         ' 0.125.
         If rsd.ConfidenceCoefficient_.HasValue AndAlso Round(dtstOperating.ConfidenceCoefficient.Value, 3) <> rsd.ConfidenceCoefficient_.Value Then
            sErr = String.Format("The confidence coefficient for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0502", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.ConfidenceCoefficient_.HasValue Then
         sErr = String.Format("The confidence coefficient for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0503", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      If dtstOperating.TValue.HasValue Then
         If rsd.TValue_.HasValue AndAlso Round(dtstOperating.TValue.Value, 3) <> rsd.TValue_.Value Then
            sErr = String.Format("The T value for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0504", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      If Not rsd.TValue_.HasValue Then
         sErr = String.Format("The T value for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0505", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      'Relative Accuracy may need a special calculation now
      Dim dRelAcc As Decimal? = Nothing
      ' Relative accuracy is recomputed from the mean difference, confidence coefficient and mean
      ' reference value. It is compared at two decimals only when both it and the reported value
      ' exist.
      If dtstOperating.MeanDifference.HasValue AndAlso dtstOperating.ConfidenceCoefficient.HasValue AndAlso dtstOperating.MeanRefValue.HasValue Then
         dRelAcc = RelativeAccuracy(dtstOperating.MeanDifference.Value, dtstOperating.ConfidenceCoefficient.Value, dtstOperating.MeanRefValue.Value)
      End If
      If dRelAcc.HasValue Then
         If rsd.RelativeAccuracy_.HasValue Then
            If Round(dRelAcc.Value, 2) <> rsd.RelativeAccuracy_.Value Then
               sErr = String.Format("The Relative Accuracy for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0506", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         End If
      End If
      If Not rsd.RelativeAccuracy_.HasValue Then
         sErr = String.Format("The Relative Accuracy for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0507", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      'APS decision (also requires the relative accuracy specification)
      Dim dAPSPass As Boolean = dtstOperating.UsedRunCount >= 9, dAPSInitPass As Boolean = dAPSPass
      Dim dMeanDiffAPSPass As Boolean = False, dMeanDiffAPSInitPass As Boolean = False
      ' Fewer than nine used runs fail both the pass and the frequency decision outright. With
      ' nine or more, the recomputed relative accuracy decides, against the pass limit and the
      ' frequency limit respectively. If it could not be computed, nine runs alone count as
      ' passing both.
      If dAPSPass AndAlso dRelAcc.HasValue Then
         dAPSPass = dRelAcc.Value <= CONST_PassLimit_RA
         dAPSInitPass = dRelAcc.Value <= CONST_FreqLimit_RA

         ' Mean-difference alternatives are evaluated only when the relative accuracy misses the
         ' pass limit. If it meets the pass limit but misses the frequency limit, the alternative
         ' flags stay False.
         If Not dAPSPass AndAlso Not sys Is Nothing Then
            Select Case sys.SystemTypeCode
               Case SystemTypeCodeType.Gas, SystemTypeCodeType.NOxE, SystemTypeCodeType.NOxP
                  'These do not need a mean difference
               Case SystemTypeCodeType.NOx 'NOx
                  ' Each alternative compares the absolute mean difference with a pass limit and a
                  ' frequency limit. For NOx, NOxC, SO2 and flow it applies only to low emitters
                  ' judged by reference value; CO2, O2 and moisture have no such condition.
                  If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_lbmmBtu Then
                     dMeanDiffAPSPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_PassLimit_APS_lbmmBtu
                     dMeanDiffAPSInitPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_lbmmBtu
                  End If

               Case SystemTypeCodeType.NOxC, SystemTypeCodeType.SO2 'NOxC, SO2
                  If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_ppm Then
                     dMeanDiffAPSPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_PassLimit_APS_ppm
                     dMeanDiffAPSInitPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_ppm
                  End If

               Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2
                  dMeanDiffAPSPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_PassLimit_APS_CO2O2
                  dMeanDiffAPSInitPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_CO2O2

               Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM
                  dMeanDiffAPSPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_PassLimit_APS_H2O
                  dMeanDiffAPSInitPass = rsd.MeanDifference_.HasValue AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_H2O

               Case SystemTypeCodeType.Flow
                  ' Flow converts to velocities the same way as the test-level check and needs all
                  ' three values.
                  If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanDifference_.HasValue AndAlso rsd.StackArea_.HasValue Then
                     Dim dRefVel As Decimal, dRata As Decimal
                     dRefVel = rsd.MeanRATAReferenceValue_.Value / (3600 * rsd.StackArea_.Value)
                     dRata = rsd.MeanDifference_.Value / (3600 * rsd.StackArea_.Value)
                     If dRefVel <= CONST_LowEmitter_fps Then
                        dMeanDiffAPSPass = Math.Abs(dRata) <= CONST_PassLimit_APS_Flow
                        dMeanDiffAPSInitPass = Math.Abs(dRata) <= CONST_FreqLimit_APS_Flow
                     End If
                  End If

            End Select

         End If

      End If
      ' N is wrong when the relative accuracy misses a limit but the mean-difference alternative
      ' meets it, at either the pass or the frequency level. Y is wrong when the relative accuracy
      ' meets both limits. Example: nine runs with relative accuracy inside both limits accept N
      ' and report Y.
      Select Case rsd.APSIndicator
         Case XmlQACert.IndicatorType.N
            If (Not dAPSPass AndAlso dMeanDiffAPSPass) _
            OrElse (Not dAPSInitPass AndAlso dMeanDiffAPSInitPass) Then
               sErr = String.Format("RATA test '{0}' load '{1}' should indicate passing according to an Alternate Performance Specification.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0508", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Case XmlQACert.IndicatorType.Y
            If dAPSPass AndAlso dAPSInitPass Then
               sErr = String.Format("RATA test '{0}' load '{1}' should not indicate passing according to an Alternate Performance Specification.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0509", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Case XmlQACert.IndicatorType.Blank
            sErr = String.Format("APS indicator for RATA test '{0}' load '{1}' cannot be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0510", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
      End Select

      'BAF value also has a special calc
      Dim dBAF As Decimal? = Nothing, dSpecialBAF As Decimal? = Nothing
      ' The BAF is first computed from the mean difference and mean CEM value. It is then forced
      ' to 1 when the mean difference is no larger than the absolute confidence coefficient, and
      ' always for CO2, O2 and moisture systems. Example: a mean difference of 0.2 and a
      ' coefficient of -0.5 give 1.
      If dtstOperating.MeanDifference.HasValue AndAlso dtstOperating.MeanCEMValue.HasValue Then
         dBAF = BiasAdjustmentFactor(dtstOperating.MeanDifference.Value, dtstOperating.MeanCEMValue.Value)
      End If
      If dtstOperating.MeanDifference.HasValue AndAlso dtstOperating.ConfidenceCoefficient.HasValue _
      AndAlso dtstOperating.MeanDifference.Value <= Math.Abs(dtstOperating.ConfidenceCoefficient.Value) Then
         dBAF = 1
      End If
      If Not sys Is Nothing Then
         Select Case sys.SystemTypeCode
            Case SystemTypeCodeType.Gas, SystemTypeCodeType.NOxE, SystemTypeCodeType.NOxP
            Case SystemTypeCodeType.CO2, SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM, SystemTypeCodeType.O2 'H2O, H2OM, CO2, O2
               dBAF = 1
               dSpecialBAF = Nothing
            ' Low-emitter NOx, NOxC, SO2 and flow summaries also get a capped value, used as an
            ' alternative when the computed BAF exceeds it.
            Case SystemTypeCodeType.NOx 'NOx
               If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_lbmmBtu Then
                  dSpecialBAF = CONST_LowEmitter_BAFMax
               End If
            Case SystemTypeCodeType.NOxC, SystemTypeCodeType.SO2 'NOxC, SO2
               If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_ppm Then
                  dSpecialBAF = CONST_LowEmitter_BAFMax
               End If
            Case SystemTypeCodeType.Flow 'Flow
               If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.StackArea_.HasValue Then
                  If rsd.MeanRATAReferenceValue_.Value / (3600 * rsd.StackArea_.Value) <= CONST_LowEmitter_fps Then dSpecialBAF = CONST_LowEmitter_BAFMax
               End If
         End Select
      End If
      ' Under nine used runs no BAF is computed, so the reported value is only checked for
      ' presence below.
      If dtstOperating.UsedRunCount < 9 Then dBAF = Nothing

      ' Presence follows the pass decision: the BAF must be blank when neither the relative
      ' accuracy nor the mean-difference alternative passed, and present when either did. Only a
      ' present value on a passing summary is compared with the recomputation, rounded to three
      ' places.
      If Not dAPSPass AndAlso Not dMeanDiffAPSPass AndAlso rsd.BiasAdjustmentFactor_.HasValue Then
         sErr = String.Format("Bias adjustment for RATA test '{0}' load '{1}' must be blank for a failed test.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0511", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      ElseIf (dAPSPass OrElse dMeanDiffAPSPass) AndAlso Not rsd.BiasAdjustmentFactor_.HasValue Then
         sErr = String.Format("Bias adjustment for RATA test '{0}' load '{1}' must not be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
         RaiseMessage(SeverityLevel.Error, "BQAM-0512", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      ElseIf dBAF.HasValue AndAlso rsd.BiasAdjustmentFactor_.HasValue Then
         Dim bAPSBAFPass As Boolean = Round(dBAF.Value, 3) = rsd.BiasAdjustmentFactor_.Value
         ' When a cap applies and the computed value exceeds it, reporting either the computed
         ' value or the cap passes.
         If dSpecialBAF.HasValue AndAlso dBAF.Value > dSpecialBAF.Value Then bAPSBAFPass = bAPSBAFPass OrElse Round(dSpecialBAF.Value, 3) = rsd.BiasAdjustmentFactor_.Value
         If Not bAPSBAFPass Then
            sErr = String.Format("Bias adjustment for RATA test '{0}' load '{1}' does not match recalculated value.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0513", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If

      'Check the reference method code, diluent reference methods, and stack info
      If Not bDiluentMethod Then 'If the test is not for O2 or CO2, these cannot be reported
         ' Methods without diluent need a blank diluent method, stack area and stack diameter;
         ' area and diameter are tested as text, so any text counts. Diluent methods need all
         ' three, with area and diameter checked through their nullable forms.
         If rsd.CO2OrO2ReferenceMethodCode <> XmlQACert.CO2OrO2ReferenceMethodType.Blank Then
            sErr = String.Format("Diluent reference method for RATA test '{0}' load '{1}' must be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0514", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
         If Not String.IsNullOrEmpty(rsd.StackArea) Then
            sErr = String.Format("Stack area for RATA test '{0}' load '{1}' must be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0515", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
         If Not String.IsNullOrEmpty(rsd.StackDiameter) Then
            sErr = String.Format("Stack diameter for RATA test '{0}' load '{1}' must be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0516", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      Else
         If rsd.CO2OrO2ReferenceMethodCode = XmlQACert.CO2OrO2ReferenceMethodType.Blank Then
            sErr = String.Format("Diluent reference method for RATA test '{0}' load '{1}' must not be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0517", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
         If Not rsd.StackArea_.HasValue Then
            sErr = String.Format("Stack area for RATA test '{0}' load '{1}' must not be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0518", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
         If Not rsd.StackDiameter_.HasValue Then
            sErr = String.Format("Stack diameter for RATA test '{0}' load '{1}' must not be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0519", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If

      'Check the number of traverse points
      If bRectDuctWAF Then
         ' Finds the plan's rectangular-duct WAF record covering the test end time and takes its
         ' traverse point count. With no covering record, or a count that cannot be read, the
         ' reported count only has to be present.
         Dim iWafTraversePoints As Integer? = Nothing
         If Not usp Is Nothing AndAlso tEndDate.HasValue Then
            For Each rdWAF As XmlMonPlan.RectangularDuctWAFData In usp.RectangularDuctWAFData()
               ' A record's window runs from its begin date plus begin hour to its end date plus
               ' end hour plus 3599 seconds. An end hour of 14 ends the window at 14:59:59, and a
               ' missing hour ends it at 23:59:59. An end date that cannot be read leaves the
               ' window open-ended.
               Dim dtWAFBegin As Date = rdWAF.WAFBeginDate, dtWAFEnd As Date = Date.MaxValue
               Dim dtTemp As Date, iTemp As Integer
               If Integer.TryParse(rdWAF.WAFBeginHour, iTemp) Then dtWAFBegin = dtWAFBegin.AddHours(iTemp)
               If Date.TryParse(rdWAF.WAFEndDate, dtTemp) Then
                  dtWAFEnd = dtTemp
                  If Integer.TryParse(rdWAF.WAFEndHour, iTemp) Then
                     dtWAFEnd = dtWAFEnd.AddHours(iTemp).AddSeconds(3599)
                  Else
                     dtWAFEnd = dtWAFEnd.AddHours(23).AddSeconds(3599)
                  End If
               End If
               ' Records whose window does not contain the end time are skipped. The first
               ' covering record is used even if its count cannot be read.
               If tEndDate.Value < dtWAFBegin OrElse tEndDate.Value > dtWAFEnd Then Continue For
               If Integer.TryParse(rdWAF.NumberOfTraversePointsWAF, iTemp) Then iWafTraversePoints = iTemp
               Exit For 'We have what we need and are executing a report function even if this test code is not reported.
            Next
         End If
         If Not rsd.NumberOfTraversePoints_.HasValue OrElse (iWafTraversePoints.HasValue AndAlso rsd.NumberOfTraversePoints_.Value <> iWafTraversePoints.Value) Then
            sErr = String.Format("Traverse point count for RATA test '{0}' load '{1}' does not match monitoring plan.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0520", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      Else
         If Not String.IsNullOrEmpty(rsd.NumberOfTraversePoints) Then
            sErr = String.Format("Traverse point count for RATA test '{0}' load '{1}' must be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0521", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If

      'Check the wall effects fields
      If Not bUsesWAF Then
         ' Methods without wall effects need both WAF text fields blank. Methods with wall effects
         ' may not report both values.
         If Not String.IsNullOrEmpty(rsd.CalculatedWAF) OrElse Not String.IsNullOrEmpty(rsd.DefaultWAF) Then
            sErr = String.Format("Wall Effect values for RATA test '{0}' load '{1}' must be blank.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0522", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      Else
         If Not String.IsNullOrEmpty(rsd.CalculatedWAF) AndAlso Not String.IsNullOrEmpty(rsd.DefaultWAF) Then
            sErr = String.Format("Both a default and calculated Wall Effect value for RATA test '{0}' load '{1}' cannot be reported.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
            RaiseMessage(SeverityLevel.Error, "BQAM-0523", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         Else
            If rsd.ReferenceMethodCode = XmlQACert.RefMethodCodeType.D2H AndAlso Not rsd.DefaultWAF_.HasValue Then
               sErr = String.Format("The default Wall Effect value for RATA test '{0}' load '{1}' must be reported.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0524", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            ElseIf Not rsd.CalculatedWAF_.HasValue Then
               sErr = String.Format("The calculated Wall Effect value for RATA test '{0}' load '{1}' must be reported.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode))
               RaiseMessage(SeverityLevel.Error, "BQAM-0525", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False

            End If
         End If
      End If

      'Changed all checks on protocol gas to be outside this function to allow more straightforward checking.
      '      The current assumption is that protocol gas checks can all be done within one test, but the loops
      '      should be somewhat flexible if that changes in the future.

      Return Passed
   End Function

   ''' <summary>
   ''' Checks the flow-specific data for a RATA run.
   ''' </summary>
   ''' <param name="usesWAF">Set true if the run on this system must report the END WAF test code(s).</param>
   ''' <param name="frrd">The flow run data from the results file.</param>
   Private Function CheckFlowRun(ByVal mp As MonitoringPlan, ByVal tsd As TestSummaryData, ByVal rsd As RATASummaryData, ByVal rrd As RATARunData, _
            ByVal usesWAF As Boolean, ByVal frrd As XmlQACert.FlowRATARunData, ByVal usp As XmlMonPlan.IUnitStackPipe, ByVal sys As XmlMonPlan.MonitoringSystemData, _
            ByVal errors As List(Of RATAConflict)) As Boolean
      ' Checks the flow data of one used run. It recomputes dry and wet molecular weight, the
      ' traverse point count, the mean velocity and the stack flow rate, and compares each with
      ' the reported value.
      Dim Passed As Boolean = True, sErr As String = ""
      Dim dStackMoleWght, dWetMoleWght, dAbspres, dAbstemp As Decimal, dWetflow, dMeanCalcvel, dMeanTemp As Decimal?

      ' Every listed field is needed by the recomputations below, so any gap ends the check at
      ' once with False.
      If frrd Is Nothing OrElse Not frrd.NumberOfTraversePoints_.HasValue OrElse Not frrd.BarometricPressure_.HasValue _
         OrElse Not frrd.StaticStackPressure_.HasValue OrElse Not frrd.PercentCO2_.HasValue OrElse Not frrd.PercentO2_.HasValue _
         OrElse Not frrd.PercentMoisture_.HasValue OrElse Not frrd.DryMolecularWeight_.HasValue OrElse Not frrd.WetMolecularWeight_.HasValue _
         OrElse Not frrd.AvgVelocityWithoutWallEffects_.HasValue OrElse Not frrd.AverageStackFlowRate_.HasValue Then
         sErr = String.Format("RATA run flow data for test '{0}' load '{1}' run {2} cannot have any blank entries.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0484", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Return False
      End If

      'Verify the WAF values if necessary
      If Not usesWAF Then
         ' For methods without wall effects, the run's WAF velocity and calculated WAF text must
         ' be blank.
         If Not String.IsNullOrEmpty(frrd.AverageVelocityWithWallEffects) OrElse Not String.IsNullOrEmpty(frrd.CalculatedWAF) Then
            sErr = String.Format("Reference method for RATA test '{0}' load '{1}' run {2} required blank WAF entries.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0485", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If

      'Check the values in the flow run
      dStackMoleWght = DryMolecularWeight(frrd.PercentCO2_.GetValueOrDefault, frrd.PercentO2_.GetValueOrDefault)
      ' Dry molecular weight is recomputed from percent CO2 and O2, and wet molecular weight from
      ' that dry value and percent moisture. Each is compared at two decimals, while the message
      ' shows the unrounded recomputed value.
      If Round(dStackMoleWght, 2) <> frrd.DryMolecularWeight_.GetValueOrDefault Then
         sErr = String.Format("Dry Molecular Weight {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
               frrd.DryMolecularWeight_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, dStackMoleWght)
         RaiseMessage(SeverityLevel.Error, "BQAM-0532", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      dWetMoleWght = WetMolecularWeight(dStackMoleWght, frrd.PercentMoisture_.GetValueOrDefault)
      If Round(dWetMoleWght, 2) <> frrd.WetMolecularWeight_.GetValueOrDefault Then
         sErr = String.Format("Wet Molecular Weight {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
               frrd.WetMolecularWeight_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, dWetMoleWght)
         RaiseMessage(SeverityLevel.Error, "BQAM-0533", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If


      Dim dStatSummary As RATATraverseDataStatSummary
      'Check the tests in the set of traverse points
      If Not frrd.RATATraverseData Is Nothing Then
         ' Each non-null traverse point is checked by CheckTraverseData. The count compared
         ' afterwards still includes null entries.
         For Each rtd As XmlQACert.RATATraverseData In frrd.RATATraverseData
            If rtd Is Nothing Then Continue For
            Passed = Passed And CheckTraverseData(mp, tsd, rsd, rrd, frrd, rtd, usp, sys, errors)
         Next

         If frrd.NumberOfTraversePoints_.GetValueOrDefault <> frrd.RATATraverseData.Count Then
            sErr = String.Format("Traverse data count {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
                  frrd.NumberOfTraversePoints_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, frrd.RATATraverseData.Count)
            RaiseMessage(SeverityLevel.Error, "BQAM-0534", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      Else
         ' With no traverse list, the declared point count, which already passed the blank check,
         ' must be exactly 0.
         If frrd.NumberOfTraversePoints_.GetValueOrDefault <> 0 Then
            sErr = String.Format("Traverse data count {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
                  frrd.NumberOfTraversePoints_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, 0)
            RaiseMessage(SeverityLevel.Error, "BQAM-0535", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If
      ' Summarizes the traverse list, which may be Nothing. A missing summary or mean skips the
      ' velocity and flow comparisons.
      dStatSummary = RATATraverseDataListSummarized(frrd.RATATraverseData)

      'Verify average velocity
      If Not dStatSummary Is Nothing AndAlso dStatSummary.MeanCalculatedVelocity.HasValue Then
         ' The mean calculated velocity is rounded to two places before it is compared with the
         ' reported average velocity without wall effects.
         dMeanCalcvel = Round(dStatSummary.MeanCalculatedVelocity.GetValueOrDefault, 2)
         If frrd.AvgVelocityWithoutWallEffects_.GetValueOrDefault <> dMeanCalcvel.Value Then
            sErr = String.Format("Stack velocity {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
                  frrd.AvgVelocityWithoutWallEffects_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, dMeanCalcvel.Value)
            RaiseMessage(SeverityLevel.Error, "BQAM-0536", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If
      ' Absolute pressure comes from the barometric and static stack pressures.
      dAbspres = AbsolutePressure(frrd.BarometricPressure_.GetValueOrDefault, frrd.StaticStackPressure_.GetValueOrDefault, False)

      'Wet stack flow (Frrd._Avg flow)
      dAbstemp = 0
      dWetflow = Nothing
      ' Wet stack flow is recomputed only when there is a stack area and a mean traverse
      ' temperature. It uses the reported velocity, not the recomputed one, and is then rounded to
      ' the nearest 1000. Example: 1,234,567 becomes 1,235,000.
      If rsd.StackArea_.HasValue AndAlso Not dStatSummary Is Nothing Then
         If dStatSummary.MeanTemperature.HasValue Then
            dMeanTemp = dStatSummary.MeanTemperature
            dAbstemp = AbsoluteTemperature(dMeanTemp.GetValueOrDefault, False)
            dWetflow = WetStackFlow(frrd.AvgVelocityWithoutWallEffects_.GetValueOrDefault, rsd.StackArea_.GetValueOrDefault, dAbspres, dAbstemp, False)
            dWetflow = 1000 * (Round(dWetflow.Value / 1000))
         End If
      End If

      If dWetflow.HasValue Then
         If dWetflow.GetValueOrDefault <> frrd.AverageStackFlowRate_.GetValueOrDefault Then
            sErr = String.Format("Stack Flow Rate {0} for RATA test '{1}' load '{2}' run {3} is inconsistent with recalculated result {4}.", _
                  frrd.AverageStackFlowRate_.GetValueOrDefault, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, dWetflow.GetValueOrDefault)
            RaiseMessage(SeverityLevel.Error, "BQAM-0537", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If

      Return Passed
   End Function

   ''' <summary>
   ''' Checks one traverse point of a flow run: required fields, the pressure choice, the point ID
   ''' length, yaw and pitch against the reference method, the recomputed velocity and the
   ''' point-used fields. It is Public, unlike the other per-record checks.
   ''' </summary>
   Public Function CheckTraverseData(ByVal mp As MonitoringPlan, ByVal tsd As TestSummaryData, ByVal rsd As RATASummaryData, ByVal rrd As RATARunData, _
            ByVal frrd As XmlQACert.FlowRATARunData, ByVal rtd As XmlQACert.RATATraverseData, ByVal usp As IUnitStackPipe, ByVal sys As MonitoringSystemData, _
            ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""
      Dim bPointUsed As Boolean = False, bUsesYaw As Boolean = True, bUsesPitch As Boolean = True
      ' By default yaw and pitch are expected and the point-used indicator is not. M2FJ, M2GJ and
      ' M2J use the indicator; M2G, M2GJ and M2GH drop pitch; M2J drops yaw. M2F, M2FH and any
      ' other code keep the defaults.
      Select Case rsd.ReferenceMethodCode
         Case RefMethodCodeType.M2FJ
            bPointUsed = True
         Case RefMethodCodeType.M2G
            bUsesPitch = False
         Case RefMethodCodeType.M2GJ
            bPointUsed = True
            bUsesPitch = False
         Case RefMethodCodeType.M2GH
            bUsesPitch = False
         Case RefMethodCodeType.M2J
            bPointUsed = True
            bUsesYaw = False
         Case RefMethodCodeType.M2F, RefMethodCodeType.M2FH
            'Handled by a residual case
      End Select

      Dim sRecCalc As Decimal?

      ' One of the two differential pressures is expected, and having neither fails here. A
      ' missing field returns False at once, which keeps the length check below from reading a
      ' blank point ID.
      If String.IsNullOrEmpty(rtd.ProbeID) OrElse rtd.ProbeTypeCode = XmlQACert.ProbeTypeCodeType.Blank _
         OrElse rtd.PressureMeasureCode = XmlQACert.PressureMeasureCodeType.Blank OrElse String.IsNullOrEmpty(rtd.MethodTraversePointID) _
         OrElse Not rtd.VelocityCalibrationCoefficient_.HasValue OrElse Not rtd.LastProbeDate_.HasValue _
         OrElse (Not rtd.AvgSquareVelDiffPressure_.HasValue AndAlso Not rtd.AvgVelDiffPressure_.HasValue) _
         OrElse Not rtd.TStackTemperature_.HasValue OrElse Not rtd.CalculatedVelocity_.HasValue Then
         sErr = String.Format("RATA traverse data for test '{0}' load '{1}' run {2} is missing required entries.", tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0538", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Return False
      End If

      ' Reporting both pressures is an error, even though either one alone satisfies the
      ' required-field check above.
      If rtd.AvgVelDiffPressure_.HasValue Then
         If rtd.AvgSquareVelDiffPressure_.HasValue Then
            sErr = String.Format("RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} cannot report both a Delta Pressure and Delta Pressure square root.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0539", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If

      If rtd.MethodTraversePointID.Length <> 3 Then
         sErr = String.Format("RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} must be three characters.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0540", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      ' Yaw must be present exactly when the method uses it, and pitch follows the same rule.
      If (bUsesYaw AndAlso Not rtd.YawAngle_.HasValue) OrElse (Not bUsesYaw AndAlso rtd.YawAngle_.HasValue) Then
         sErr = String.Format("Yaw angle on RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} is inconsistent with reference method.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0541", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If
      If (bUsesPitch AndAlso Not rtd.PitchAngle_.HasValue) OrElse (Not bUsesPitch AndAlso rtd.PitchAngle_.HasValue) Then
         sErr = String.Format("Pitch angle on RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} is inconsistent with reference method.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0542", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      End If

      'Check the calculated velocity
      sRecCalc = Nothing
      ' Velocity is recomputed from the calibration coefficient, whichever pressure is present,
      ' the point temperature, the run pressures and the wet molecular weight. A missing yaw or
      ' pitch enters as 0. The result is rounded to two places.
      If rtd.VelocityCalibrationCoefficient_.HasValue AndAlso (rtd.AvgSquareVelDiffPressure_.HasValue OrElse rtd.AvgVelDiffPressure_.HasValue) _
            AndAlso rtd.TStackTemperature_.HasValue AndAlso frrd.BarometricPressure_.HasValue _
            AndAlso frrd.StaticStackPressure_.HasValue AndAlso frrd.WetMolecularWeight_.HasValue Then

         Dim dAbspres As Decimal = AbsolutePressure(frrd.BarometricPressure_.GetValueOrDefault, frrd.StaticStackPressure_.GetValueOrDefault, False)
         Dim dAbstemp As Decimal = AbsoluteTemperature(rtd.TStackTemperature_.GetValueOrDefault, False)
         sRecCalc = StackVelocity(rtd.VelocityCalibrationCoefficient_.GetValueOrDefault, rtd.AvgVelDiffPressure_, rtd.AvgSquareVelDiffPressure_,
               dAbstemp, dAbspres, frrd.WetMolecularWeight_.GetValueOrDefault, rtd.YawAngle_.GetValueOrDefault, rtd.PitchAngle_.GetValueOrDefault, False)
         sRecCalc = Round(sRecCalc.GetValueOrDefault, 2)
      End If
      If sRecCalc.HasValue Then
         If sRecCalc.GetValueOrDefault <> rtd.CalculatedVelocity_.GetValueOrDefault Then
            sErr = String.Format("Calculated velocity {0} for RATA traverse data ID '{1}' for test '{2}' load '{3}' run {4} does not match recalculated value {5}.", _
                  rtd.CalculatedVelocity_.GetValueOrDefault, rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber, sRecCalc.GetValueOrDefault)
            RaiseMessage(SeverityLevel.Error, "BQAM-0543", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If

      'Check the Point Used
      If Not bPointUsed AndAlso rtd.PointUsedIndicator <> XmlQACert.IndicatorType.Blank Then
         ' For methods that do not use the indicator it must be blank. The Else branch also takes
         ' their blank case, so the blank rules below apply to every method.
         sErr = String.Format("Point used for RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} must be blank.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0544", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      Else
         ' N is never allowed. A blank indicator needs the replacement velocity and wall-effect
         ' point count to be blank, and Y needs both present.
         Select Case rtd.PointUsedIndicator
            Case XmlQACert.IndicatorType.N
               sErr = String.Format("Point used for RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3} must be blank or 1.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0545", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            Case XmlQACert.IndicatorType.Blank
               If rtd.ReplacementVelocity_.HasValue OrElse rtd.NumberWallEffectsPoints_.HasValue Then
                  sErr = String.Format("Number of WAF points and replacement velocity must be blank for RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3}.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0546", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If
            Case XmlQACert.IndicatorType.Y
               If Not rtd.ReplacementVelocity_.HasValue OrElse Not rtd.NumberWallEffectsPoints_.HasValue Then
                  sErr = String.Format("Number of WAF points and replacement velocity must not be blank for RATA traverse data ID '{0}' for test '{1}' load '{2}' run {3}.", rtd.MethodTraversePointID, tsd.TestNumber, FirstEnumName(rsd.OperatingLevelCode), rrd.RunNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0547", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If

         End Select

      End If

      Return Passed
   End Function

   ''' <summary>
   ''' Checks one testing-body record. Every contact field except the middle initial must be
   ''' present, and the length limits are checked only when all of them are.
   ''' </summary>
   Private Function CheckAETBRecord(ByVal mp As MonitoringPlan, ByVal tsd As TestSummaryData, ByVal aetb As AirEmissionTestingData, ByVal usp As IUnitStackPipe, ByVal sys As MonitoringSystemData, ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""

      If String.IsNullOrEmpty(aetb.QIFirstName) OrElse String.IsNullOrEmpty(aetb.QILastName) OrElse String.IsNullOrEmpty(aetb.AETBName) OrElse String.IsNullOrEmpty(aetb.AETBPhoneNumber) OrElse String.IsNullOrEmpty(aetb.AETBEmail) OrElse String.IsNullOrEmpty(aetb.ProviderName) OrElse String.IsNullOrEmpty(aetb.ProviderEmail) Then
         sErr = String.Format("AETB entries are missing for RATA test '{0}'.", tsd.TestNumber)
         RaiseMessage(SeverityLevel.Error, "BQAM-0548", sErr)
         If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         Passed = False
      Else
         ' Lengths are counted in characters. Each limit is checked separately, so every overlong
         ' field is reported.
         If aetb.QILastName.Length > 25 Then
            sErr = String.Format("Last name {0} for RATA test '{1}' AETB record exceeds 25 characters.", aetb.QILastName, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0549", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         If aetb.QIFirstName.Length > 25 Then
            sErr = String.Format("First name {0} for RATA test '{1}' AETB record exceeds 25 characters.", aetb.QIFirstName, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0550", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         If Not String.IsNullOrEmpty(aetb.QIMiddleInitial) AndAlso aetb.QIMiddleInitial.Length > 1 Then
            sErr = String.Format("Middle initial {0} for RATA test '{1}' AETB record exceeds 1 character.", aetb.QIMiddleInitial, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0551", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         If aetb.AETBName.Length > 50 Then
            sErr = String.Format("AETB name {0} for RATA test '{1}' AETB record exceeds 50 characters.", aetb.AETBName, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0552", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         If aetb.AETBPhoneNumber.Length > 18 Then
            sErr = String.Format("AETB phone {0} for RATA test '{1}' AETB record exceeds 18 characters.", aetb.AETBPhoneNumber, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0553", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

         If aetb.ProviderName.Length > 50 Then
            sErr = String.Format("AETB provider {0} for RATA test '{1}' AETB record exceeds 50 characters.", aetb.ProviderName, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Error, "BQAM-0554", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If

      End If

      Return Passed
   End Function

   ''' <summary>
   ''' Works out which gases the test's reference methods need and counts the protocol gas records
   ''' per gas and level. It checks each record with CheckProtocolOneGas, then requires every level
   ''' for each needed gas.
   ''' </summary>
   Private Function CheckProtocolGasses(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal sys As MonitoringSystemData,
         ByVal tsd As TestSummaryData, ByVal rd As RATAData, ByVal pgs As List(Of ProtocolGasData),
         ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""
      ' The reference methods seen across all summaries, plus M3A when any summary's diluent
      ' method is M3A. The list is passed to CheckProtocolOneGas.
      Dim lMethods As New List(Of RefMethodCodeType)
      ' For each gas the methods need, a count of records per gas level. A gas key with an empty
      ' inner map means no records were found for that gas.
      Dim dsSysGasCodes As New Dictionary(Of XmlMonPlan.SystemTypeCodeType, Dictionary(Of XmlQACert.GasLevelCodeType, Integer))

      'Create the set of gases to check
      If rd IsNot Nothing AndAlso rd.RATASummaryData IsNot Nothing Then
         For Each rsd As RATASummaryData In rd.RATASummaryData
            If Not lMethods.Contains(rsd.ReferenceMethodCode) Then
               lMethods.Add(rsd.ReferenceMethodCode)
               ' M6C needs SO2, M7E needs NOxC, and M3 and M3A need O2 and CO2. The combined M6C3A
               ' and 7E3A methods add O2 and CO2 to their own gas. Other methods add nothing.
               Select Case rsd.ReferenceMethodCode
                  Case RefMethodCodeType.M6C
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.SO2) Then
                        dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.SO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     End If
                  Case RefMethodCodeType.M6C3A
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.SO2) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.SO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.O2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.CO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                  Case RefMethodCodeType.M7E
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.NOxC) Then
                        dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.NOxC, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     End If
                  Case RefMethodCodeType.Item7E3A
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.NOxC) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.NOxC, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.O2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.CO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                  Case RefMethodCodeType.M3, RefMethodCodeType.M3A
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then
                        dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.O2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     End If
                     If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then
                        dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.CO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
                     End If
               End Select
            End If

            ' An M3A diluent method adds O2 and CO2 even when no summary's main method is M3A, and
            ' is recorded once in the method list.
            If rsd.CO2OrO2ReferenceMethodCode = XmlQACert.CO2OrO2ReferenceMethodType.M3A AndAlso Not lMethods.Contains(XmlQACert.RefMethodCodeType.M3A) Then
               lMethods.Add(XmlQACert.RefMethodCodeType.M3A)
               If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then
                  dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.O2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
               End If
               If Not dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then
                  dsSysGasCodes.Add(XmlMonPlan.SystemTypeCodeType.CO2, New Dictionary(Of XmlQACert.GasLevelCodeType, Integer))
               End If
            End If
         Next
      End If

      'Further limit the list of systems to check if possible
      If Not sys Is Nothing AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then
         ' When both O2 and CO2 are needed, only those the system actually has as components are
         ' kept; a system with neither drops both. Components not found on the unit/stack are
         ' skipped.
         Dim bHasO2 As Boolean = False, bHasCO2 As Boolean = False
         For Each msc As XmlMonPlan.MonitoringSystemComponentData In sys.MonitoringSystemComponentData
            Dim cd As XmlMonPlan.ComponentData = usp.FindComponent_(msc.CID_())
            If cd Is Nothing Then Continue For
            If cd.ComponentTypeCode = XmlMonPlan.ComponentTypeCodeType.O2 Then bHasO2 = True
            If cd.ComponentTypeCode = XmlMonPlan.ComponentTypeCodeType.CO2 Then bHasCO2 = True
         Next
         If Not bHasCO2 Then
            ' Removing the entry means no levels are required for that gas.
            dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.CO2) = Nothing : dsSysGasCodes.Remove(XmlMonPlan.SystemTypeCodeType.CO2)
         End If
         If Not bHasO2 Then
            dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.O2) = Nothing : dsSysGasCodes.Remove(XmlMonPlan.SystemTypeCodeType.O2)
         End If
      End If

      'Make the run through the protocol gasses records
      If Not pgs Is Nothing Then
         ' Each record adds to the count of every needed gas its code contains, so a mixed
         ' cylinder can count for several gases at once. Every record is still checked
         ' individually, whether or not it counts.
         For Each pg As XmlQACert.ProtocolGasData In pgs
            If pg Is Nothing Then Continue For

            If GasCodeContainsSO2(pg.GasTypeCode) AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.SO2) Then
               If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.SO2).ContainsKey(pg.GasLevelCode) Then
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.SO2).Add(pg.GasLevelCode, 1)
               Else
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.SO2)(pg.GasLevelCode) += 1
               End If
            End If
            If GasCodeContainsNX(pg.GasTypeCode) AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.NOxC) Then
               If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.NOxC).ContainsKey(pg.GasLevelCode) Then
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.NOxC).Add(pg.GasLevelCode, 1)
               Else
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.NOxC)(pg.GasLevelCode) += 1
               End If
            End If
            If GasCodeContainsO2(pg.GasTypeCode) AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then
               If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.O2).ContainsKey(pg.GasLevelCode) Then
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.O2).Add(pg.GasLevelCode, 1)
               Else
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.O2)(pg.GasLevelCode) += 1
               End If
            End If
            If GasCodeContainsCO2(pg.GasTypeCode) AndAlso dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then
               If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.CO2).ContainsKey(pg.GasLevelCode) Then
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.CO2).Add(pg.GasLevelCode, 1)
               Else
                  dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.CO2)(pg.GasLevelCode) += 1
               End If
            End If

            Passed = Passed And CheckProtocolOneGas(tsd, pg, lMethods, errors)

         Next
      End If

      ' Every member of GasLevelCodeType must have at least one record for each needed gas. A
      ' missing level is reported once per gas and level.
      If dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.NOxC) Then
         For Each gl As XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(GasLevelCodeType))
            If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.NOxC).ContainsKey(gl) Then
               sErr = String.Format("RATA test '{0}' is missing protocol gas data for NOx level '{1}'.", tsd.TestNumber, gl.ToString)
               RaiseMessage(SeverityLevel.Error, "BQAM-0555", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Next
      End If

      If dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.SO2) Then
         For Each gl As XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(GasLevelCodeType))
            If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.SO2).ContainsKey(gl) Then
               sErr = String.Format("RATA test '{0}' is missing protocol gas data for SO2 level '{1}'.", tsd.TestNumber, gl.ToString)
               RaiseMessage(SeverityLevel.Error, "BQAM-0556", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Next
      End If

      If dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.O2) Then
         For Each gl As XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(GasLevelCodeType))
            If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.O2).ContainsKey(gl) Then
               sErr = String.Format("RATA test '{0}' is missing protocol gas data for O2 level '{1}'.", tsd.TestNumber, gl.ToString)
               RaiseMessage(SeverityLevel.Error, "BQAM-0557", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Next
      End If

      If dsSysGasCodes.ContainsKey(XmlMonPlan.SystemTypeCodeType.CO2) Then
         For Each gl As XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(GasLevelCodeType))
            If Not dsSysGasCodes(XmlMonPlan.SystemTypeCodeType.CO2).ContainsKey(gl) Then
               sErr = String.Format("RATA test '{0}' is missing protocol gas data for CO2 level '{1}'.", tsd.TestNumber, gl.ToString)
               RaiseMessage(SeverityLevel.Error, "BQAM-0592", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Next
      End If

      Return Passed
   End Function

   ''' <summary>
   ''' Checks one protocol gas record: parse errors in its gas code, the cylinder fields for its
   ''' gas-code category, expiry against the test begin date, and whether the code suits any of the
   ''' test's gas reference methods.
   ''' </summary>
   Private Function CheckProtocolOneGas(ByVal tsd As TestSummaryData, ByVal pg As ProtocolGasData, ByVal refMethods As List(Of RefMethodCodeType), ByVal errors As List(Of RATAConflict)) As Boolean
      Dim Passed As Boolean = True, sErr As String = ""
      If pg IsNot Nothing Then
         Dim sGasCode As String
         sGasCode = pg.GasTypeCode
         ' Parse problems are raised as one Fatal message plus one per problem, but produce only
         ' one conflict entry. Checking continues with the raw code.
         Dim lGasCodeErrors As List(Of String) = FindGasTypeCodeErrors(sGasCode)
         Dim dtExpiry As Date
         If lGasCodeErrors IsNot Nothing AndAlso lGasCodeErrors.Count > 0 Then
            Passed = False
            sErr = String.Format("Errors found parsing Gas Code '{0}', test '{1}'.", sGasCode, tsd.TestNumber)
            RaiseMessage(SeverityLevel.Fatal, "BQAM-0590", sErr)
            For Each sMsg As String In lGasCodeErrors
               RaiseMessage(SeverityLevel.Fatal, "BQAM-0591", sMsg)
            Next
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
         End If
         ' Codes in the first list take no cylinder data at all. Codes in the second list need a
         ' cylinder ID and expiration date but no vendor. All other codes need vendor, cylinder ID
         ' and expiration date, with the vendor at most 8 characters and the cylinder ID at most
         ' 25.
         If sGasCode = "CEMNMHC" OrElse sGasCode = "NMHCCEMNMN" Then
            'Require no cylinder information
            If Not String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse Not String.IsNullOrEmpty(pg.VendorIdentifier) _
               OrElse Not (String.IsNullOrEmpty(pg.ExpirationDate)) Then
               sErr = String.Format("'{0}' gas types cannot have cylinder information, test '{1}'.", pg.GasTypeCode.ToString, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0558", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         ElseIf sGasCode = "EFC" OrElse sGasCode = "EFCM" _
            OrElse sGasCode = "EFCMF" OrElse sGasCode = "EFCMH" _
            OrElse sGasCode = "EFCMFH" Then
            'Require a cylinder ID and expiration date, but not a vendor ID
            If Not String.IsNullOrEmpty(pg.VendorIdentifier) Then
               sErr = String.Format("'{0}' gas types cannot have cylinder vendor ID, test '{1}'.", pg.GasTypeCode, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0559", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
            If String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse String.IsNullOrEmpty(pg.ExpirationDate) Then
               sErr = String.Format("'{0}' gas types cannot have blank cylinder ID or expiration date, test '{1}'.", pg.GasTypeCode, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0586", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         Else
            'Require a nonzero cylinder ID <= 25 characters, vendor ID <= 8 characters, expiration date
            If String.IsNullOrEmpty(pg.VendorIdentifier) OrElse String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse String.IsNullOrEmpty(pg.ExpirationDate) Then
               sErr = String.Format("'{0}' gas types cannot have blank cylinder information, test '{1}'", pg.GasTypeCode.ToString, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0560", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
            ' Length limits apply only when the value is present; a blank value is already
            ' reported above.
            If Not String.IsNullOrEmpty(pg.VendorIdentifier) AndAlso pg.VendorIdentifier.Length > 8 Then
               sErr = String.Format("Vendor ID {0} exceeds 8 characters, test '{1}'.", pg.VendorIdentifier, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0561", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
            If Not String.IsNullOrEmpty(pg.CylinderIdentifier) AndAlso pg.CylinderIdentifier.Length > 25 Then
               sErr = String.Format("Cylinder ID {0} exceeds 25 characters, test '{1}'", pg.CylinderIdentifier, tsd.TestNumber)
               RaiseMessage(SeverityLevel.Error, "BQAM-0562", sErr)
               If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
               Passed = False
            End If
         End If

         ' Expiry is checked only when the date text parses and the test has a begin time. Only
         ' the date part is compared, so a cylinder expiring on the test day is still accepted.
         If Date.TryParse(pg.ExpirationDate, dtExpiry) Then
            If tsd.BeginDateTime_.HasValue Then
               If tsd.BeginDateTime_.Value.Date > dtExpiry Then
                  sErr = String.Format("Cylinder ID {0} has expired, test '{1}'.", pg.CylinderIdentifier, tsd.TestNumber)
                  RaiseMessage(SeverityLevel.Error, "BQAM-0563", sErr)
                  If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
                  Passed = False
               End If
            End If
         End If

         ' Cleared so that an earlier message does not trigger the method check below.
         sErr = ""
         Dim bMethodError As Boolean = False, bCheckedCodesForMethod As Boolean = False
         If refMethods IsNot Nothing Then
            ' bMethodError marks that some gas-based method is present, and bCheckedCodesForMethod
            ' marks that the gas code suits one of them, which ends the scan. Other methods change
            ' neither flag, so a test with only flow methods never raises this check. Example:
            ' methods M6C and M7E with an O2-only code both set the first flag and neither
            ' matches, so the code is reported.
            For Each m As RefMethodCodeType In refMethods
               Select Case m
                  Case RefMethodCodeType.M3, RefMethodCodeType.M3A, RefMethodCodeType.M3B, RefMethodCodeType.M6C3A, RefMethodCodeType.M20M3A
                     bMethodError = True
                     If GasCodeContainsO2(pg.GasTypeCode) OrElse GasCodeContainsCO2(pg.GasTypeCode) Then bCheckedCodesForMethod = True
                  Case RefMethodCodeType.M6C
                     bMethodError = True
                     If GasCodeContainsSO2(pg.GasTypeCode) Then bCheckedCodesForMethod = True
                  Case RefMethodCodeType.M7E
                     bMethodError = True
                     If GasCodeContainsNX(pg.GasTypeCode) Then bCheckedCodesForMethod = True
                  Case RefMethodCodeType.Item7E3A
                     bMethodError = True
                     If GasCodeContainsNX(pg.GasTypeCode) OrElse GasCodeContainsO2(pg.GasTypeCode) OrElse GasCodeContainsCO2(pg.GasTypeCode) Then bCheckedCodesForMethod = True
               End Select
               If bCheckedCodesForMethod Then Exit For
            Next
         End If
         ' A non-empty method list is also required, so the message always names at least one
         ' method.
         If bMethodError AndAlso Not bCheckedCodesForMethod AndAlso refMethods IsNot Nothing AndAlso refMethods.Count > 0 Then
            ' Builds the method list for the message. A single method is named alone; several are
            ' joined with commas and the trailing separator is removed.
            Dim sMethodList$ = ""
            If refMethods.Count = 1 Then
               sMethodList = String.Format("reference method {0}", QACertMainCommon.UserFriendlyEnumText(refMethods(0)))
            Else
               sMethodList = "reference methods "
               For Each m As RefMethodCodeType In refMethods
                  sMethodList &= QACertMainCommon.UserFriendlyEnumText(m) & ", "
               Next
               sMethodList = sMethodList.Remove(sMethodList.Length - 2, 2)
            End If
            sErr = String.Format("Gas Code {0} is inconsistent with {1} for test '{2}'.", pg.GasTypeCode, sMethodList, tsd.TestNumber)
         End If
         If Not String.IsNullOrEmpty(sErr) Then
            RaiseMessage(SeverityLevel.Error, "BQAM-0564", sErr)
            If errors IsNot Nothing Then errors.Add(New RATAConflict(RATAConflict.RATAConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, RATAConflict.RATAConflictUserDisplayLevelEnum.Yes, sErr))
            Passed = False
         End If
      End If

      Return Passed
   End Function

#Region "Classes to hold conflict information"
   'This class holds cert conflict information

   Public Class RATAConflict
      ''' <summary>
      ''' One problem found while checking: its severity, the unit/stack ID, the ID passed as system
      ''' (usually the monitoring system ID), how to show it to the user, and the message text. The
      ''' fields are public and set once by the constructor below.
      ''' </summary>
      Public Severity As RATAConflictSeverityEnum
      Public USPID As String
      Public MID As String
      Public UserDisplay As RATAConflictUserDisplayLevelEnum
      Public Description As String
      ''' <summary>
      ''' The parameterless constructor is private and the full one is Friend, so instances are made
      ''' only inside this assembly, with every field supplied.
      ''' </summary>
      Private Sub New()
      End Sub
      Friend Sub New(ByVal lvl As RATAConflictSeverityEnum, ByVal unit As String, ByVal system As String, _
                     ByVal display As RATAConflictUserDisplayLevelEnum, ByVal dsc As String)
         Severity = lvl
         USPID = unit
         MID = system
         UserDisplay = display
         Description = dsc
      End Sub
      ''' <summary>
      ''' Failed is used only for a test whose result code is FAILED.
      ''' </summary>
      Public Enum RATAConflictSeverityEnum
         Info
         Warning
         Serious
         Failed
      End Enum
      ''' <summary>
      ''' No is used only for the wrong-system-type warning and YesWithMsgBox only for failed
      ''' results; every other conflict uses Yes.
      ''' </summary>
      Public Enum RATAConflictUserDisplayLevelEnum
         No
         Yes
         YesWithMsgBox
      End Enum
   End Class
#End Region

   ''' <summary>
   ''' Pairs a test's unit/stack with its system as the value in CheckRATAs' dictionary. As a
   ''' structure it is copied on assignment, so filling a local and adding it stores an independent
   ''' copy.
   ''' </summary>
   Private Structure UnitSystemInstancePair
      Public USP As XmlMonPlan.IUnitStackPipe
      Public System As XmlMonPlan.MonitoringSystemData
   End Structure

End Module
End Namespace
