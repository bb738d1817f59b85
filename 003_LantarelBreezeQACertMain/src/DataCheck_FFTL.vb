' Validates fuel flow-to-load test summaries against a monitoring plan. It checks two kinds of
' summary: quarterly analyses and baselines. Each finding is reported through RaiseMessage with a
' BQAM code and, when the caller passes a list, also stored as an FFTLConflicts entry.
' CheckFFTLAnalysis and CheckFFTLBaseline each keep only tests of their own type that sit on gas
' or oil flow systems found by FindSystem, pair every kept test with related data, run a per-test
' routine, and then flag repeated test numbers. CheckForExtraneousFFTLAnalysis separately flags
' tests submitted for units whose Unit_Time data show no operating hour. Each Check function
' clears the caller's list first and returns False when a failing rule fires; some rules only warn
' and leave the result True.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports MessageType = Lantarel.Common.General.SeverityLevel
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.QACertMain

    Public Module DataCheck_FFTL

#Region "Constants"

        Private Const MCONST_ERRORLIMIT_LARGE As Decimal = 10
        Private Const MCONST_ERRORLIMIT_SMALL As Decimal = 15

#End Region

#Region "Types"

        ''' <summary>
        ''' One finding recorded for the caller: a severity, the unit/stack-pipe ID in USPID, the
        ''' monitoring system ID in MID, a display choice and the message text. The severity is
        ''' chosen per rule and need not match the level passed to RaiseMessage for the same
        ''' finding. For example, a system missing from the plan is raised at the Warnings level but
        ''' stored as Serious.
        ''' </summary>
        Public Class FFTLConflicts
            ''' <summary>
            ''' Declared in the order Info, Warning, Serious, Failed. Entries built in this module
            ''' use only Warning, Serious and Failed.
            ''' </summary>
            Enum FFTLConflictSeverityEnum
                Info
                Warning
                Serious
                Failed
            End Enum

            ''' <summary>
            ''' Every entry created in this module uses Yes.
            ''' </summary>
            Enum FFTLConflictUserDisplayEnum
                No
                Yes
                YesWithMsgBox
            End Enum

            ''' <summary>
            ''' The private parameterless constructor and the Friend constructor below work
            ''' together. Outside code cannot create an empty entry, and only code in this assembly
            ''' can build one, always with all five values supplied.
            ''' </summary>
            Private Sub New()
            End Sub
            Friend Sub New(ByVal lvl As FFTLConflictSeverityEnum, _
                        ByVal unit As String, _
                        ByVal system As String, _
                        ByVal display As FFTLConflictUserDisplayEnum, _
                        ByVal dsc As String)

                Severity = lvl
                USPID = unit
                MID = system
                UserDisplay = display
                Description = dsc
            End Sub


            Public Severity As FFTLConflictSeverityEnum
            Public USPID As String
            Public MID As String
            Public UserDisplay As FFTLConflictUserDisplayEnum
            Public Description As String
        End Class

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Checks a batch of quarterly FFTL analysis tests and returns True only if no failing rule
        ''' fires for any of them. The steps run in a fixed order: keep valid tests, attach a
        ''' baseline to each, run CheckAnalysisOneTest, detect repeated test numbers, then flag
        ''' Failed results. A test dropped at the selection step is reported there but never reaches
        ''' the later checks. Because the list is cleared on entry, calling another check with the
        ''' same list discards these findings.
        ''' </summary>
        Public Function CheckFFTLAnalysis(ByVal mpMonPlan As MonitoringPlan, _
                                  ByVal tsdFFTLTests As List(Of TestSummaryData), _
                                  ByVal tsdFFTLBaselines As List(Of TestSummaryData), _
                                  Optional ByVal errors As List(Of FFTLConflicts) = Nothing) As Boolean

            Dim bRetVal As Boolean = True
            Dim dicFFTLTests As New Dictionary(Of TestSummaryData, TestSummaryData)
            Dim strMsg As String = ""


            ' empty the error list
            If errors IsNot Nothing Then errors.Clear()


            ' base on ftlTests, check whether flow or oil types etc and build dictionary array, based on baseline test time

            If mpMonPlan Is Nothing Then

                ' Without a plan no system type can be looked up, so the method stops before
                ' touching any test. The errors list has already been cleared and receives no
                ' entry for this case.
                RaiseMessage(MessageType.Errors, "BQAM-0148", "Cannot check FFTL data without supplying a Monitoring Plan.")
                Return False

            End If


            ' create collection of FFTL Analysis tests to check
            If tsdFFTLTests IsNot Nothing Then

                ' Selection pass. A null test list is skipped, which leaves an empty dictionary
                ' and a True result. Each kept test becomes a dictionary key whose value starts as
                ' Nothing and is filled by the baseline pass below.
                For Each tsdTest As TestSummaryData In tsdFFTLTests

                    ' hopefully test is applicable to this system
                    If tsdTest.TestTypeCode = TestTypeCodeType.FFTL Then

                        ' check that system has correct type for FFTL
                        Dim sysInfo As MonitoringSystemData = FindSystem(mpMonPlan, tsdTest.USPID, tsdTest.MonitoringSystemID)
                        If sysInfo IsNot Nothing Then

                            ' Only gas or oil flow systems may carry this test. Any other system
                            ' type adds a failing Warning entry, and the test is left out of every
                            ' later check, including the content rules.
                            If sysInfo.IsGasFlowSystem_ OrElse sysInfo.IsOilFlowSystem_ Then

                                ' hooray we can add it
                                If dicFFTLTests.ContainsKey(tsdTest) = False Then

                                    ' Keys are compared with TestSummaryData's own equality, so
                                    ' this guard catches the same entry supplied twice. The repeat
                                    ' is reported through RaiseMessage only; it adds no errors
                                    ' entry and does not change the result.
                                    dicFFTLTests.Add(tsdTest, Nothing)

                                Else

                                    RaiseMessage(MessageType.Errors, "BQAM-0149", String.Format("Unable to add test '{0}' for system '{1}' to test collection because of duplication of entries.", tsdTest.TestNumber, tsdTest.MonitoringSystemID))

                                End If

                            Else

                                ' error, should not have FFTL test
                                strMsg = String.Format("Test '{0}' for system '{1}' is of type '{2}' and should not have a Fuel Flow-to-Load test.", tsdTest.TestNumber, tsdTest.MonitoringSystemID, sysInfo.SystemTypeCode.ToString)

                                RaiseMessage(MessageType.Warnings, "BQAM-0150", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdTest.USPID, tsdTest.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False

                            End If

                        Else

                            ' can't find system?
                            strMsg = String.Format("Cannot find System '{0}' for Unit/Pipe '{1}' in Monitoring Plan.", tsdTest.MonitoringSystemID, tsdTest.USPID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0151", strMsg)

                            ' A system missing from the plan is raised at the Warnings level but
                            ' recorded as Serious. The test is dropped, so its contents are never
                            ' examined.
                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdTest.USPID, tsdTest.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                            bRetVal = False
                        End If

                    Else

                        ' Entries of any other test type are skipped with an Info message and
                        ' never affect the result.
                        RaiseMessage(MessageType.Info, "BQAM-0152", String.Format("Ignoring test type '{0}' of test '{1}' for Fuel Flow-to-Load Test checking.", FirstEnumName(tsdTest.TestTypeCode), tsdTest.TestNumber))

                    End If

                Next ' next test in collection

            End If


            ' find the appropriate baseline for the analysis or record nothing
            Dim arrTests(0 To dicFFTLTests.Keys.Count - 1) As TestSummaryData
            ' The keys are copied into an array first so that the loop below can assign each key's
            ' value without enumerating the dictionary it is changing. With no kept tests, the
            ' bounds 0 To -1 give an empty array and the loop does nothing.
            dicFFTLTests.Keys.CopyTo(arrTests, 0)

            For Each keyTest In arrTests
                ' Each kept test gets the baseline chosen by FindBaselineTestSummaryForAnalysis,
                ' or Nothing when none fits. A Nothing baseline is still passed on;
                ' CheckAnalysisOneTest reports it but does not fail the test for it.
                dicFFTLTests(keyTest) = FindBaselineTestSummaryForAnalysis(keyTest, tsdFFTLBaselines)
            Next


            ' begin checking the checks
            For Each keyTestAnalysis In dicFFTLTests.Keys

                ' And does not short-circuit, so CheckAnalysisOneTest runs for every test and adds
                ' its findings even after an earlier test has made the result False.
                bRetVal = bRetVal And CheckAnalysisOneTest(mpMonPlan, keyTestAnalysis, dicFFTLTests(keyTestAnalysis), errors)

            Next ' next test in collection


            ' check for duplicate tests
            Dim uidLog As String = "|@|"
            ' Repeated test numbers are found with a delimited string. uidLog starts as '|@|', and
            ' each new number is appended followed by '|@|'. For numbers A1 then A1, the first
            ' search for '|@|A1|@|' in '|@|' misses and uidLog becomes '|@|A1|@|'; the second
            ' search hits. The delimiters on both sides keep '1' from matching inside '11'.
            ' Numbers are compared across all systems, so two systems sharing a number are flagged
            ' too.
            For Each keyTestAnalysis In dicFFTLTests.Keys

                Dim strUID As String = keyTestAnalysis.TestNumber & "|@|"
                If uidLog.Contains("|@|" & strUID) Then

                    strMsg = String.Format("Duplicate Fuel Flow-to-Load Test ID '{0}' found for system '{1}'.", keyTestAnalysis.TestNumber, keyTestAnalysis.MonitoringSystemID)

                    ' Only the second and later occurrences of a number are flagged, each recorded
                    ' as Serious. The first occurrence is never reported.
                    RaiseMessage(MessageType.Failed, "BQAM-0153", strMsg)
                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, keyTestAnalysis.USPID, keyTestAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                    bRetVal = False

                Else

                    uidLog = uidLog & strUID

                End If

            Next


            ' check for failed tests
            For Each keyTestAnalysis In dicFFTLTests.Keys

                ' A Failed test result makes the whole batch return False and is recorded with the
                ' Failed severity, even when every data rule passed. The RaiseMessage level used
                ' for it is only Info.
                If keyTestAnalysis.TestResultCode = TestSummaryTestResultCodeType.Failed Then

                    strMsg = String.Format("Fuel Flow-to-Load test '{0}' system '{1}' failed to pass.", keyTestAnalysis.TestNumber, keyTestAnalysis.MonitoringSystemID)
                    RaiseMessage(MessageType.Info, "BQAM-0154", strMsg)

                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Failed, keyTestAnalysis.USPID, keyTestAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                    bRetVal = False

                End If

            Next

            Return bRetVal

        End Function

        ''' <summary>
        ''' Single-test overload. It wraps the test in a one-item list and delegates, so the errors
        ''' list is still cleared and every batch step runs for that one test.
        ''' </summary>
        Public Function CheckFFTLAnalysis(ByVal mpMonPlan As MonitoringPlan, _
                              ByVal tsdFFTLTest As TestSummaryData, _
                              ByVal tsdFFTLBaselines As List(Of TestSummaryData), _
                              Optional ByVal errors As List(Of FFTLConflicts) = Nothing) As Boolean

            Dim listFFTLTests As New List(Of TestSummaryData)
            listFFTLTests.Add(tsdFFTLTest)

            Return CheckFFTLAnalysis(mpMonPlan, listFFTLTests, tsdFFTLBaselines, errors)

        End Function

        ''' <summary>
        ''' Applies the per-test rules to one analysis and its matched baseline, which may be
        ''' Nothing. Every rule is evaluated even after one fails, so the caller collects all
        ''' findings in one pass. Several rules add a Warning entry yet leave the result True; the
        ''' comments below mark which ones.
        ''' </summary>
        Private Function CheckAnalysisOneTest(ByVal mp As MonitoringPlan, _
                                              ByVal tsdAnalysis As TestSummaryData, _
                                              ByVal tsdBaseline As TestSummaryData, _
                                              ByVal errors As List(Of FFTLConflicts)) As Boolean

            Dim bRetVal As Boolean = True
            ' The expected item count depends on the result code. A test whose baseline is still
            ' in progress must carry no items; any other result must carry exactly one. For
            ' example, a Passed test with two items fails here, and its message reports a count of
            ' 2.
            Dim strMsg As String

            ' If test is skipped, there should be no check data
            If tsdAnalysis.TestResultCode = TestSummaryTestResultCodeType.BaselineInProgress AndAlso tsdAnalysis.Items.Count <> 0 Then
                strMsg = String.Format("Fuel Flow-to-Load Summary tests cannot have any data while the Baseline is in progress, test '{0}'.", tsdAnalysis.TestNumber)
                RaiseMessage(MessageType.Failed, "BQAM-0155", strMsg)

                If errors IsNot Nothing Then
                    errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, _
                                                tsdAnalysis.USPID, _
                            tsdAnalysis.MonitoringSystemID, _
                                                 FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, _
                                                 strMsg))
                End If
                bRetVal = False

            ElseIf tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.BaselineInProgress AndAlso tsdAnalysis.Items.Count <> 1 Then
                strMsg = String.Format("Fuel Flow-to-Load Summary tests require one Flow-to-Load Analysis, test '{0}' has {1} checks.", tsdAnalysis.TestNumber, tsdAnalysis.Items.Count)
                RaiseMessage(MessageType.Failed, "BQAM-0156", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, _
                                                                          tsdAnalysis.USPID, _
                                                                          tsdAnalysis.MonitoringSystemID, _
                                                                          FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, _
                                                                          strMsg))
                bRetVal = False

            End If


            Dim tsdFFTLTest As FuelFlowToLoadTestData = Nothing
            ' Only the first item is read. It stays Nothing when there are no items or when the
            ' first item is not FuelFlowToLoadTestData, and every later content check skips a
            ' Nothing test.
            If tsdAnalysis.Items.Count > 0 Then tsdFFTLTest = TryCast(tsdAnalysis.Items.Item(0), FuelFlowToLoadTestData)

            ' A missing analysis item is accepted only while the baseline is in progress.
            ' Otherwise it fails as unreadable, in addition to any count failure already recorded
            ' above.
            If tsdFFTLTest Is Nothing AndAlso tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.BaselineInProgress Then
                strMsg = String.Format("Fuel Flow-to-Load analysis data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Failed, "BQAM-0157", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, _
                                                                          tsdAnalysis.USPID, _
                                                                          tsdAnalysis.MonitoringSystemID, _
                                                                          FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, _
                                                                          strMsg))

                bRetVal = False
            End If


            Dim tsdFFTLBaseline As FuelFlowToLoadBaselineData = Nothing

            ' A missing or empty baseline raises an Errors-level message but adds no entry and
            ' leaves the result unchanged. tsdFFTLBaseline then stays Nothing, which turns off the
            ' basis-code cross-check further down.
            If tsdBaseline Is Nothing OrElse tsdBaseline.Items.Count = 0 Then

                ' required quarter(s) may yet need to be submitted
                RaiseMessage(MessageType.Errors, "BQAM-0158", String.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID))

            Else

                ' The first baseline item is cast even when there are several, so the cross-check
                ' can still use it. Both the wrong-count case and the unreadable case produce
                ' messages only.
                tsdFFTLBaseline = TryCast(tsdBaseline.Items.Item(0), FuelFlowToLoadBaselineData)

                If tsdBaseline.Items.Count <> 1 Then
                    ' data may still be correct, so not setting bRetVal to false
                    RaiseMessage(MessageType.Failed, "BQAM-0159", String.Format("Fuel Flow-to-Load Summary tests require one Fuel Flow-to-Load baseline, test '{0}' has {1} baselines.", tsdBaseline.TestNumber, tsdBaseline.Items.Count))
                End If

                If tsdFFTLBaseline Is Nothing Then
                    RaiseMessage(MessageType.Failed, "BQAM-0160", String.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID))
                End If

            End If


            ' check that basis code has corresponding baseline ratio entry
            If tsdFFTLBaseline IsNot Nothing And tsdFFTLTest IsNot Nothing Then

                ' This cross-check runs only when both the analysis item and the baseline item
                ' were readable. The basis code names the baseline value the analysis relies on.
                ' HeatRateRatio needs BaselineGHR_, and FuelFlowToLoadRatio needs
                ' BaselineFuelFlowToLoadRatio_; a missing value fails as Serious. Any other basis
                ' code is not checked here.
                If tsdFFTLTest.TestBasisCode <> TestBasisCodeType.NullValue Then

                    Select Case tsdFFTLTest.TestBasisCode

                        Case TestBasisCodeType.HeatRateRatio

                            ' check that baseline ghr is specified
                            If tsdFFTLBaseline.BaselineGHR_ Is Nothing Then
                                strMsg = String.Format("Fuel Flow-to-Load check for test '{0}' system '{1}' indicates a Heat Rate Ratio is required but no GHR is found.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                                RaiseMessage(MessageType.Warnings, "BQAM-0161", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                            End If

                        Case TestBasisCodeType.FuelFlowToLoadRatio

                            ' check that baseline flow-to-load ratio is specified
                            If tsdFFTLBaseline.BaselineFuelFlowToLoadRatio_ Is Nothing Then
                                strMsg = String.Format("Fuel Flow-to-Load check for test '{0}' system '{1}' indicates a Fuel Flow-toLoad Ratio is required but no baseline is found.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                                RaiseMessage(MessageType.Warnings, "BQAM-0162", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False

                            End If

                    End Select

                End If

            End If


            ' check basic boilerplate basis items for blank values
            If tsdAnalysis.TestNumber = "" Then ' test id cannot be blank
                strMsg = String.Format("Test Number cannot be blank for system '{0}'.", tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0163", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            ' Test reason rules. A blank reason, and the reasons MEE and NewBaseline, each add a
            ' Warning entry but leave the result True. Every other reason passes.
            If tsdAnalysis.TestReasonCode = TestReasonCodeType.NullValue Then  ' testreasoncode cannot be blank
                strMsg = String.Format("Test Reason cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0165", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

            ElseIf tsdAnalysis.TestReasonCode = TestReasonCodeType.MEE Or tsdAnalysis.TestReasonCode = TestReasonCodeType.NewBaseline Then   ' testreasoncode must be valid
                strMsg = String.Format("Test Reason '{0}' is not a valid reason for the Fuel Flow-to-Load check test '{1}' system '{2}'.", FirstEnumName(tsdAnalysis.TestReasonCode), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0164", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

            End If

            ' The summary-level ComponentID must be empty, and a value fails the test. By
            ' contrast, the span scale, description, begin/end date-time and grace period rules
            ' below only warn.
            If tsdAnalysis.ComponentID <> "" Then
                ' Component ID must be blank
                strMsg = String.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0166", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False

            End If

            If tsdAnalysis.SpanScaleCode <> SpanScaleCodeType.NullValue Then
                ' Span Scale Code must be blank
                strMsg = String.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0167", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                'bRetVal remains true
            End If

            If tsdAnalysis.TestDescription <> "" Then
                ' test Description must be blank
                strMsg = String.Format("Test description must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0168", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                'bRetVal remains true
            End If

            ' Result code rules. A blank code fails, Ignored and PassedbywaiverofRATACorBAAS fail,
            ' and every other code passes this step. Which codes are valid also decides which
            ' field-presence rules apply further down.
            If tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.NullValue Then ' test must have valid entry
                Select Case tsdAnalysis.TestResultCode
                    Case TestSummaryTestResultCodeType.Ignored, TestSummaryTestResultCodeType.PassedbywaiverofRATACorBAAS
                        ' not valid for a Fuel Flow-to-Load test
                        strMsg = String.Format("Test reason '{0}' is not a valid Fuel Flow-to-Load entry for test '{1}' system '{2}'.", FirstEnumName(tsdAnalysis.TestReasonCode), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                        RaiseMessage(MessageType.Warnings, "BQAM-0169", strMsg)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False

                End Select

            Else

                ' test result cannot be blank
                strMsg = String.Format("Test reason must not be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0170", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False

            End If

            ' If any one of the three begin parts is non-empty, one warning is added. A test with
            ' only a begin hour is flagged the same as one with a full date. The end parts below
            ' follow the same pattern.
            If tsdAnalysis.BeginDate <> "" OrElse tsdAnalysis.BeginHour <> "" OrElse tsdAnalysis.BeginMinute <> "" Then
                ' begin date hour must be blank
                strMsg = String.Format("Begin Data/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0171", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                'bRetVal remains true
            End If
            If tsdAnalysis.EndDate <> "" OrElse tsdAnalysis.EndHour <> "" OrElse tsdAnalysis.EndMinute <> "" Then
                ' end date hour must be blank
                strMsg = String.Format("End Data/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0172", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                'bRetVal remains true
            End If

            ' grace period indicator should be blank, but it is OK if not.
            If tsdAnalysis.GracePeriodIndicator <> XmlQACert.IndicatorType.Blank Then
                strMsg = String.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0173", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                'bRetVal remains true
            End If

            ' check flow-to-load test contents
            If tsdFFTLTest IsNot Nothing Then

                ' first check when fields should be blank
                Select Case tsdAnalysis.TestResultCode

                    ' Required fields depend on the result code. FewerThan168Hours and Aborted
                    ' must have no basis code, average difference or hours used. Aborted must also
                    ' have no cofiring, ramping or low-range exclusion hours, which
                    ' FewerThan168Hours may still report. Each violation fails the test.
                    Case TestSummaryTestResultCodeType.FewerThan168Hours, TestSummaryTestResultCodeType.Aborted

                        ' check that appropriate fields are blank
                        If tsdFFTLTest.TestBasisCode <> TestBasisCodeType.NullValue Then ' basis code must be blank
                            strMsg = String.Format("Test basis code must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0174", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False
                        End If

                        If tsdFFTLTest.AverageDifference_ IsNot Nothing Then ' average difference must be blank
                            strMsg = String.Format("Average Difference must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0178", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False
                        End If

                        If tsdFFTLTest.NumberOfHoursUsed_ IsNot Nothing Then ' HoursUsed must be blank
                            strMsg = String.Format("Hours used must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0179", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False
                        End If

                        ' check for valid values
                        If tsdAnalysis.TestResultCode = TestSummaryTestResultCodeType.Aborted Then

                            If tsdFFTLTest.NumberOfHoursExcludedCofiring_ IsNot Nothing Then ' cofiring must be blank
                                strMsg = String.Format("Cofiring exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                                RaiseMessage(MessageType.Warnings, "BQAM-0180", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                            End If

                            If tsdFFTLTest.NumberOfHoursExcludedRamping_ IsNot Nothing Then ' hours excluded because of ramping must be blank
                                strMsg = String.Format("Ramping exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                                RaiseMessage(MessageType.Warnings, "BQAM-0181", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False

                            End If

                            If tsdFFTLTest.NumberOfHoursExcludedLowRange_ IsNot Nothing Then ' Hours excluded for low range test must be blank
                                strMsg = String.Format("Low load exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                                RaiseMessage(MessageType.Warnings, "BQAM-0182", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                            End If

                        End If

                    ' Failed and Passed must have a basis code, an average difference and hours
                    ' used. Other result codes, including BaselineInProgress, skip these field
                    ' checks. A Failed result is also flagged separately by the batch caller.
                    Case TestSummaryTestResultCodeType.Failed, TestSummaryTestResultCodeType.Passed

                        If tsdFFTLTest.TestBasisCode = TestBasisCodeType.NullValue Then  ' basis code cannot be blank
                            strMsg = String.Format("Test basis code cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0183", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False

                        End If

                        If tsdFFTLTest.AverageDifference_ Is Nothing Then  ' average difference cannot be blank
                            strMsg = String.Format("Average Difference cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0184", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False

                        End If

                        If tsdFFTLTest.NumberOfHoursUsed_ Is Nothing Then 'HoursUsed cannot be blank
                            strMsg = String.Format("Hours used cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0185", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False

                        End If

                End Select

            End If

            ' Staleness check, run only when the analysis has a first quarter date and the
            ' baseline has a begin hour. Let S be the first day of the baseline's quarter; the
            ' limit is S plus 60 months. An analysis quarter starting at S plus 60 months or later
            ' fails as Serious, while one starting at S plus 57 months passes this test.
            If tsdAnalysis.FirstDateInQuarter_ IsNot Nothing AndAlso tsdBaseline IsNot Nothing Then
                If tsdBaseline.BeginDateHour_ IsNot Nothing Then

                    ' check months rather than quarters to avoid calculating for a day
                    Dim dtmStale As DateTime = GetFirstDateInQuarter(tsdBaseline.BeginDateHour_.Value).AddMonths(60)

                    If dtmStale <= tsdAnalysis.FirstDateInQuarter_.Value Then
                        strMsg = String.Format("Fuel Flow-to-Load analysis cannot extend 20 quarters after baseline has started for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID) '60 months or 20 quarters
                        RaiseMessage(MessageType.Warnings, "BQAM-0254", strMsg)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    ElseIf GetFirstDateInPreviousQuarter(tsdBaseline.BeginDateHour_.Value).AddMonths(57) <= tsdAnalysis.FirstDateInQuarter_.Value Then
                        RaiseMessage(MessageType.Warnings, "BQAM-0337", String.Format("Fuel Flow-to-Load analysis cannot extend 20 quarters after baseline has started for test '{0}', QA needs to be done for system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID))
                    End If

                End If
            End If


            Return bRetVal

        End Function

        ''' <summary>
        ''' Check if any test summary data were submitted in non-operating quarters
        ''' </summary>
        ''' <param name="mpMonPlan"></param>
        ''' <param name="tsdFFTLChecks"></param>
        ''' <param name="dpasRawData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CheckForExtraneousFFTLAnalysis(ByVal mpMonPlan As MonitoringPlan, _
                                                        ByVal tsdFFTLChecks As List(Of TestSummaryData), _
                                                        ByVal dpasRawData As DPADictionary, _
                                                        Optional ByVal errors As List(Of FFTLConflicts) = Nothing) As Boolean

            Dim bRetVal As Boolean = True
            Dim bIsAllowed As Boolean = False

            ' empty the error list
            If errors IsNot Nothing Then errors.Clear()

            ' Both the plan and the operating data are required. If either is missing, the method
            ' returns False at once with a message and no entry.
            If mpMonPlan Is Nothing Then
                RaiseMessage(MessageType.Errors, "BQAM-0186", "Cannot check for extra Fuel Flow-to-Load Tests without supplying a Monitoring Plan.")
                Return False

            ElseIf dpasRawData Is Nothing Then
                RaiseMessage(MessageType.Errors, "BQAM-0187", "Cannot check for extra Fuel Flow-to-Load Tests without supplying operational data.")
                Return False

            End If


            ' Works unit by unit over the plan. A unit counts as operating only when
            ' FindOperatingHours returns a value above zero. A Nothing result, from data that is
            ' missing or of the wrong type, counts as not operating, so every listed test for that
            ' unit is flagged. Tests whose USPID matches no unit in the plan are never examined.
            For Each unitInfo As IUnitStackPipe In mpMonPlan.UnitsStacksPipes_

                ' default to false and then check for operating time data
                bIsAllowed = False

                Dim iTimeOperating As Integer? = FindOperatingHours(mpMonPlan, unitInfo.ID_, dpasRawData)
                If iTimeOperating IsNot Nothing AndAlso iTimeOperating > 0 Then bIsAllowed = True

                If bIsAllowed = False Then

                    ' check for test data
                    For Each ftlAnalysis As TestSummaryData In tsdFFTLChecks
                        ' Matching is by USPID only; test type and system are not compared. Each
                        ' entry in the list for a non-operating unit is therefore flagged as
                        ' Serious. For example, a unit with no operating hours and three listed
                        ' tests adds three entries.
                        If ftlAnalysis.USPID = unitInfo.ID_ Then

                            ' found an FFTL analysis test submitted for an unautherized unit, that's strange
                            Dim strMsg As String = String.Format("Fuel Flow-to-Load test '{0}' for system '{1}' should not be submitted in a non-operating quarter.", ftlAnalysis.TestNumber, ftlAnalysis.MonitoringSystemID)
                            RaiseMessage(MessageType.Failed, "BQAM-0188", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, ftlAnalysis.USPID, ftlAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                            bRetVal = False

                        End If
                    Next

                End If

            Next 'Next unit or stack

            ' True means no listed test belongs to a unit without operating hours.
            Return bRetVal

        End Function

        ''' <summary>
        ''' Checks a batch of FFTL baseline tests and returns True only if no failing rule fires for
        ''' any of them. It keeps FFTLB tests on gas or oil flow systems, gathers the related
        ''' component QA tests for each, runs CheckBaselineOneTest, then flags repeated test
        ''' numbers. Each kept baseline maps to a small dictionary that may hold the keys
        ''' 'AccuracyTest' and 'PEITest'. CheckBaselineOneTest reads those exact key names, so they
        ''' must stay in step.
        ''' </summary>
        Public Function CheckFFTLBaseline(ByVal mpMonPlan As MonitoringPlan, _
                                  ByVal tsdFFTLBases As List(Of TestSummaryData), _
                                  ByVal tsdAccuracyTests As List(Of TestSummaryData), _
                                  ByVal tsdPEITests As List(Of TestSummaryData), _
                                  Optional ByVal errors As List(Of FFTLConflicts) = Nothing) As Boolean

            Dim bRetVal As Boolean = True
            Dim dicFTLBases As New Dictionary(Of TestSummaryData, Dictionary(Of String, TestSummaryData))
            Dim strMsg As String = ""


            ' empty the error list
            If errors IsNot Nothing Then errors.Clear()


            ' base on ftlTests, check whether flow or oil types etc and build dictionary array, based on baseline test time

            If mpMonPlan Is Nothing Then

                ' As with analyses, no plan means no system lookup is possible. The method returns
                ' before any baseline is examined.
                RaiseMessage(MessageType.Errors, "BQAM-0338", "Cannot check FFTL baseline without supplying a Monitoring Plan.")
                Return False

            End If


            ' create collection of FFTL baseline tests to check
            If tsdFFTLBases IsNot Nothing Then

                For Each tsdTest As TestSummaryData In tsdFFTLBases

                    ' hopefully test is applicable to this system
                    If tsdTest.TestTypeCode = TestTypeCodeType.FFTLB Then

                        ' check that system has correct type for FFTL
                        Dim sysInfo As MonitoringSystemData = FindSystem(mpMonPlan, tsdTest.USPID, tsdTest.MonitoringSystemID)
                        If sysInfo IsNot Nothing Then

                            If sysInfo.IsGasFlowSystem_ OrElse sysInfo.IsOilFlowSystem_ Then

                                ' hooray we can add it
                                If dicFTLBases.ContainsKey(tsdTest) = False Then

                                    ' Each new baseline starts with an empty QA dictionary. A
                                    ' repeated key is reported by message only; it adds no errors
                                    ' entry and does not change the result.
                                    dicFTLBases.Add(tsdTest, New Dictionary(Of String, TestSummaryData))

                                Else

                                    RaiseMessage(MessageType.Errors, "BQAM-0339", String.Format("Unable to add test '{0}' for system '{1}' to test collection because of duplication of entries.", tsdTest.TestNumber, tsdTest.MonitoringSystemID))

                                End If

                            Else

                                ' error, should not have FFTL test
                                strMsg = String.Format("Test '{0}' for system '{1}' is of type '{2}' and should not have a Fuel Flow-to-Load baseline.", tsdTest.TestNumber, tsdTest.MonitoringSystemID, sysInfo.SystemTypeCode.ToString)

                                RaiseMessage(MessageType.Warnings, "BQAM-0340", strMsg)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdTest.USPID, tsdTest.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False

                            End If

                        Else

                            ' can't find system?
                            strMsg = String.Format("Cannot find system '{0}' for Unit/Pipe '{1}' in Monitoring Plan.", tsdTest.MonitoringSystemID, tsdTest.USPID)
                            RaiseMessage(MessageType.Warnings, "BQAM-0341", strMsg)

                            ' Recorded as Serious although raised at the Warnings level. The
                            ' baseline is dropped from every later check.
                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdTest.USPID, tsdTest.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                            ' Can't find system, so error out.
                            bRetVal = False

                        End If

                    Else

                        RaiseMessage(MessageType.Info, "BQAM-0342", String.Format("Ignoring test type '{0}' of test '{1}' for Fuel Flow-to-Load baseline checking.", FirstEnumName(tsdTest.TestTypeCode), tsdTest.TestNumber))

                    End If

                Next

            End If


            ' now find the required associated baseline tests
            Dim arrTests(0 To dicFTLBases.Keys.Count - 1) As TestSummaryData
            ' The loop works over a copy of the keys. With no kept baselines the array is empty
            ' and no QA lookup happens.
            dicFTLBases.Keys.CopyTo(arrTests, 0)

            For Each keyTest As TestSummaryData In arrTests

                Dim tsdFTL As FuelFlowToLoadBaselineData = Nothing
                ' QA tests are looked up only for baselines whose first item is
                ' FuelFlowToLoadBaselineData. Other baselines keep an empty dictionary, and
                ' CheckBaselineOneTest reports them as unreadable.
                If keyTest.Items.Count > 0 Then tsdFTL = TryCast(keyTest.Items.Item(0), FuelFlowToLoadBaselineData)

                If tsdFTL IsNot Nothing Then

                    ' find the appropriate Accuracy test qa data (most recent)
                    For Each tsdT As TestSummaryData In tsdAccuracyTests

                        If tsdT IsNot Nothing Then

                            ' A QA test matches on TestNumber alone, not on system or component.
                            ' The ContainsKey guard keeps the first match in list order, so with
                            ' two accuracy tests both numbered A7, the earlier entry is used. The
                            ' list itself must be non-null; null entries inside it are skipped.
                            If tsdFTL.AccuracyTestNumber = tsdT.TestNumber AndAlso _
                                dicFTLBases(keyTest).ContainsKey("AccuracyTest") = False Then

                                dicFTLBases(keyTest).Add("AccuracyTest", tsdT)

                            End If

                        End If

                    Next


                    ' find the appropriate PEITest qa data (most recent)
                    For Each tsdT As TestSummaryData In tsdPEITests

                        If tsdT IsNot Nothing Then

                            ' PEI tests follow the same rule: the first TestNumber match in list
                            ' order is stored, and later matches are ignored.
                            If tsdFTL.PEITestNumber = tsdT.TestNumber AndAlso _
                                dicFTLBases(keyTest).ContainsKey("PEITest") = False Then

                                dicFTLBases(keyTest).Add("PEITest", tsdT)

                            End If

                        End If

                    Next

                End If

            Next

            ' begin checking the checks
            For Each keyTest As TestSummaryData In dicFTLBases.Keys

                ' And does not short-circuit, so every kept baseline is checked and its findings
                ' are collected even after the result turns False.
                bRetVal = bRetVal And CheckBaselineOneTest(mpMonPlan, keyTest, dicFTLBases(keyTest), errors)

            Next


            ' check for duplicate tests
            Dim uidLog As String = "|@|"
            ' The same delimited-string scan as in the analysis batch. Here the message names a
            ' baseline ID, and only the second and later occurrences are flagged.
            For Each keyTestAnalysis In dicFTLBases.Keys

                Dim strUID As String = keyTestAnalysis.TestNumber & "|@|"
                If uidLog.Contains("|@|" & strUID) Then

                    strMsg = String.Format("Duplicate Fuel Flow-to-Load Baseline ID '{0}' found for system '{1}'.", keyTestAnalysis.TestNumber, keyTestAnalysis.MonitoringSystemID)

                    RaiseMessage(MessageType.Failed, "BQAM-0343", strMsg)
                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, keyTestAnalysis.USPID, keyTestAnalysis.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                    bRetVal = False

                Else

                    uidLog = uidLog & strUID

                End If

            Next

            Return bRetVal

        End Function

        ''' <summary>
        ''' Single-baseline overload. It wraps the test in a one-item list and delegates, so the
        ''' errors list is still cleared and all batch steps run.
        ''' </summary>
        Public Function CheckFFTLBaseline(ByVal mpMonPlan As MonitoringPlan, _
                          ByVal tsdFFTLBase As TestSummaryData, _
                          ByVal tsdAccuracyTests As List(Of TestSummaryData), _
                         ByVal tsdPEITests As List(Of TestSummaryData), _
                          Optional ByVal errors As List(Of FFTLConflicts) = Nothing) As Boolean


            Dim listFFTLBases As New List(Of TestSummaryData)
            listFFTLBases.Add(tsdFFTLBase)

            Return CheckFFTLBaseline(mpMonPlan, listFFTLBases, tsdAccuracyTests, tsdPEITests, errors)

        End Function

        ''' <summary>
        ''' Applies the baseline rules to one FFTLB test. It needs the unit and system from the
        ''' plan. It then derives the latest component QA time from the matched accuracy and PEI
        ''' tests. Next it decides whether a PEI test is required, from the components active when
        ''' the baseline begins. Finally it checks blank fields and which ratio values are present.
        ''' </summary>
        Private Function CheckBaselineOneTest(ByVal mp As MonitoringPlan, _
                                              ByVal tsdBaseline As TestSummaryData, _
                                              ByVal dicComponentQA As Dictionary(Of String, TestSummaryData), _
                                              ByVal errors As List(Of FFTLConflicts)) As Boolean

            Dim bRetVal As Boolean = True
            Dim unitData As IUnitStackPipe
            Dim system As MonitoringSystemData
            Dim strMsg As String

            ' get unit and system
            unitData = mp.FindUnitStackPipe_(tsdBaseline.USPID)
            system = Nothing

            If unitData IsNot Nothing Then
                system = unitData.FindMonSystem_(tsdBaseline.MonitoringSystemID)
            End If

            ' Without the unit and system, none of the component checks can run, so the method
            ' returns False immediately. This finding is raised as a message only, with no errors
            ' entry.
            If unitData Is Nothing OrElse system Is Nothing Then
                ' we've got an issue, the system
                RaiseMessage(MessageType.Failed, "BQAM-0344", String.Format("Unable to find system '{0}' is monitoring plan.", tsdBaseline.MonitoringSystemID))
                Return False
            End If


            ' test must have one check
            If tsdBaseline.Items.Count <> 1 Then
                strMsg = String.Format("Fuel Flow-to-Load Summary tests require one Fuel-to-Load Baseline, test '{0}' has {1} checks.", tsdBaseline.TestNumber, tsdBaseline.Items.Count)

                RaiseMessage(MessageType.Failed, "BQAM-0345", strMsg)
                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                ' continue checking
                bRetVal = False
            End If


            Dim tsdFTL As FuelFlowToLoadBaselineData = Nothing
            If tsdBaseline.Items.Count > 0 Then tsdFTL = TryCast(tsdBaseline.Items.Item(0), FuelFlowToLoadBaselineData)

            If tsdFTL Is Nothing Then
                strMsg = String.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Failed, "BQAM-0346", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))

                'continue checking
                bRetVal = False
            End If


            Dim tsdComponentQA As TestSummaryData = Nothing
            Dim dtmLastQADateCheck As DateTime? = Nothing

            ' get ammm per qa data
            If dicComponentQA Is Nothing OrElse dicComponentQA.ContainsKey("AccuracyTest") = False Then

                ' warning because in theory accuracy should be there if baseline is there
                RaiseMessage(MessageType.Errors, "BQAM-0347", String.Format("Accuracy/Transmitter test not found for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID))
                ' continue checking but flag that we can't check date consistency
            Else
                ' found accuracy test data, check if readable and get the latest date stamp
                tsdComponentQA = dicComponentQA.Item("AccuracyTest")

                ' The accuracy test is used only if it has type AA or ACCTDA. And binds tighter
                ' than OrElse, so a Nothing entry short-circuits before its type is read.
                If tsdComponentQA Is Nothing OrElse tsdComponentQA.TestTypeCode <> TestTypeCodeType.AA And tsdComponentQA.TestTypeCode <> TestTypeCodeType.ACCTDA Then

                    ' warning because in theory accuracy should be there if baseline is there
                    RaiseMessage(MessageType.Errors, "BQAM-0348", String.Format("Accuracy/Transmitter test data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID))
                    ' continue checking but flag that we can't check date consistency
                Else

                    ' A wrong result count only raises a message; the test is still used for the
                    ' date check.
                    If tsdComponentQA.Items.Count <> 1 Then
                        ' warning because in theory accuracy should have at most one result
                        RaiseMessage(MessageType.Failed, "BQAM-0349", String.Format("Accuracy/Transmitter Summary tests require one test result, test '{0}' has '{1}' results.", tsdComponentQA.TestNumber, tsdComponentQA.Items.Count))
                        ' data may still be correct, so not setting bRetVal to false
                    End If

                    ' double check that the component is of the right type based on test type code (breeze doesn't allow this error)
                    Dim bTypeOK As Boolean = False
                    ' The accuracy test's component must appear in the system's component list.
                    ' Membership is decided by ComponentID alone, with no check of the component's
                    ' dates. If the component is not a member, the test fails and its time is not
                    ' used.
                    For Each mscdCheck As MonitoringSystemComponentData In system.MonitoringSystemComponentData
                        ' work on the assumption that a component can only have one type for each monitoring system... it's possible but unlikely
                        If mscdCheck.ComponentID = tsdComponentQA.ComponentID Then bTypeOK = True
                    Next
                    If bTypeOK = False Then
                        strMsg = String.Format("The Component ID '{0}' for Accuracy/Transmitter Test '{1}' is not part of monitoring system '{2}' for test '{3}'.", tsdComponentQA.ComponentID, tsdComponentQA.TestNumber, tsdBaseline.MonitoringSystemID, tsdBaseline.TestNumber)
                        RaiseMessage(MessageType.Failed, "BQAM-0350", strMsg)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    Else
                        ' The accuracy end time is the first candidate. For an AA test, a later
                        ' reinstallation time replaces it. The reinstallation date is parsed and
                        ' the hour added, so a date with hour '14' gives 14:00 that day. It is
                        ' used only if both parts parse and an end time was already set.
                        dtmLastQADateCheck = tsdComponentQA.EndDateTime_

                        If tsdComponentQA.TestTypeCode = TestTypeCodeType.AA Then

                            ' the allowable monitoring methodology for after an accuracy test is one of these
                            Dim accuracyData As FuelFlowmeterAccuracyData = Nothing
                            If tsdComponentQA.Items.Count > 0 Then accuracyData = TryCast(tsdComponentQA.Items.Item(0), FuelFlowmeterAccuracyData)
                            If accuracyData Is Nothing Then
                                RaiseMessage(MessageType.Failed, "BQAM-0351", "Accuracy Summary test data is unreadable for test '{0}' component '{1}'.", tsdComponentQA.TestNumber, tsdComponentQA.ComponentID)
                            Else
                                If Not String.IsNullOrEmpty(accuracyData.ReinstallationDate) OrElse Not String.IsNullOrEmpty(accuracyData.ReinstallationHour) Then

                                    Dim dtmReinstallTime As DateTime
                                    Dim intReinstallHour As Integer
                                    If DateTime.TryParse(accuracyData.ReinstallationDate, dtmReinstallTime) AndAlso Integer.TryParse(accuracyData.ReinstallationHour, intReinstallHour) Then
                                        dtmReinstallTime = dtmReinstallTime.AddHours(intReinstallHour)

                                        ' could change to equality with some comparison of the dates to make sure baseline is greater than "or equal too" the last component qa or Nothing
                                        If dtmLastQADateCheck IsNot Nothing AndAlso dtmReinstallTime > dtmLastQADateCheck.Value Then
                                            dtmLastQADateCheck = dtmReinstallTime
                                        End If

                                    End If
                                End If
                            End If

                        End If

                    End If

                End If

            End If

            ' determine if the baseline actually requires a PEI test
            Dim bPEITestRequired As Boolean = False
            Dim dtmBaseBeginHour As DateTime

            ' The baseline begin hour, or DateTime.MinValue when it is missing, selects the system
            ' components active at that moment. Both ends of each component's window are
            ' inclusive.
            dtmBaseBeginHour = tsdBaseline.BeginDateHour_.GetValueOrDefault
            For Each mscdTime As MonitoringSystemComponentData In system.MonitoringSystemComponentData

                If dtmBaseBeginHour <= mscdTime.EndDateHour_ AndAlso dtmBaseBeginHour >= mscdTime.BeginDateHour_ Then

                    ' get the component
                    Dim compData As ComponentData = unitData.FindComponent_(mscdTime.ComponentID)

                    ' A component listed on the system but not defined on the unit fails as
                    ' Serious. It is recorded only in errors, with no RaiseMessage.
                    If compData Is Nothing Then
                        strMsg = String.Format("Component '{0}' of system '{1}' for test '{2}' is not defined for Unit/Pipe '{3}'.", mscdTime.ComponentID, tsdBaseline.MonitoringSystemID, tsdBaseline.TestNumber, tsdBaseline.USPID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    ' PEI test required for these acquisition methods
                    ElseIf compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.PT OrElse _
                        compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.CF OrElse _
                        compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.GF Then

                        ' A single active component using acquisition method PT, CF or GF is
                        ' enough to make the PEI test required.
                        bPEITestRequired = True
                    End If

                End If
            Next

            If bPEITestRequired Then
                ' A required PEI test that is not matched, or that has no end time, raises only an
                ' Errors message. The result is unchanged, and the date check then relies on the
                ' accuracy time alone. The PEITestNumber rule further down still fails the
                ' baseline if the number itself is empty.
                If dicComponentQA Is Nothing OrElse dicComponentQA.ContainsKey("PEITest") = False Then

                    ' error
                    RaiseMessage(MessageType.Errors, "BQAM-0352", String.Format("Required PEI test not found for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID))

                Else
                    ' PEI test was found

                    tsdComponentQA = dicComponentQA.Item("PEITest")

                    If tsdComponentQA Is Nothing OrElse tsdComponentQA.EndDateTime_ Is Nothing Then

                        ' error
                        RaiseMessage(MessageType.Errors, "BQAM-0353", String.Format("Required PEI test is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID))

                    Else

                        ' readable, see when the last PEI test was performed
                        Dim bTypeOK As Boolean = False
                        For Each mscdCheck As MonitoringSystemComponentData In system.MonitoringSystemComponentData
                            ' work on the assumption that a component can only have one type for each monitoring system... it's possible but unlikely
                            If mscdCheck.ComponentID = tsdComponentQA.ComponentID Then bTypeOK = True
                        Next

                        ' As with the accuracy test, the PEI test's component must belong to the
                        ' system. If it does, the PEI end time replaces the QA time when it is
                        ' later or when no QA time was set.
                        If bTypeOK = False Then
                            strMsg = String.Format("The Component ID '{0}' for the PEI Test '{1}' is not part of monitoring system '{2}' for test '{3}'.", tsdComponentQA.ComponentID, tsdComponentQA.TestNumber, tsdBaseline.MonitoringSystemID, tsdBaseline.TestNumber)
                            RaiseMessage(MessageType.Failed, "BQAM-0354", strMsg)

                            If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                            bRetVal = False
                        Else
                            If dtmLastQADateCheck Is Nothing OrElse dtmLastQADateCheck.Value < tsdComponentQA.EndDateTime_.GetValueOrDefault Then
                                dtmLastQADateCheck = tsdComponentQA.EndDateTime_.GetValueOrDefault
                            End If
                        End If

                    End If
                End If
            End If


            If tsdBaseline IsNot Nothing AndAlso dtmLastQADateCheck IsNot Nothing AndAlso dtmLastQADateCheck IsNot Nothing AndAlso tsdBaseline.BeginDateHour_ IsNot Nothing Then

                ' The baseline must begin strictly after the latest QA time. With QA ending at
                ' 10:00, a baseline beginning at 10:00 fails as Serious, and one beginning at
                ' 11:00 passes.
                If tsdBaseline.BeginDateHour_.Value <= dtmLastQADateCheck.Value Then
                    strMsg = String.Format("The baseline start time for test '{0}' system '{1}' of {2} is not consistent with the latest component QA testing of {3}.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID, tsdBaseline.BeginDateHour_.Value.ToString, dtmLastQADateCheck.Value.ToString)
                    RaiseMessage(MessageType.Warnings, "BQAM-0355", strMsg)

                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                    bRetVal = False
                End If

            End If


            ' check basic boilerplate basis items for blank values

            If tsdBaseline.TestNumber = "" Then
                ' test number cannot be blank
                strMsg = String.Format("Test number cannot be blank for system '{0}'.", tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0356", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False

            End If

            ' Unlike the analysis rules, each summary-level field that must be blank here fails
            ' the baseline. That includes span scale, reason, description, result code, minutes,
            ' grace period, year and quarter.
            If tsdBaseline.ComponentID <> "" Then
                ' Component ID must be blank
                strMsg = String.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0357", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False

            End If

            If tsdBaseline.SpanScaleCode <> SpanScaleCodeType.NullValue Then
                ' Span Scale Code must be blank
                strMsg = String.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0358", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            If tsdBaseline.TestReasonCode <> TestReasonCodeType.NullValue Then
                ' testreasoncode must be blank
                strMsg = String.Format("Test Reason Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0359", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            If tsdBaseline.TestDescription <> "" Then
                ' test Description must be blank
                strMsg = String.Format("Test description must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0360", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            If tsdBaseline.TestResultCode <> TestSummaryTestResultCodeType.NullValue Then
                ' test result code must be blank
                strMsg = String.Format("Test Result Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0361", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            ' Only the minutes must be blank. Begin and end dates and hours are allowed, and the
            ' begin hour drives the QA-time and PEI checks above.
            If tsdBaseline.BeginMinute <> "" OrElse tsdBaseline.EndMinute <> "" Then
                ' begin minute must be blank
                strMsg = String.Format("Begin/End minutes must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0362", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            If tsdBaseline.GracePeriodIndicator <> XmlQACert.IndicatorType.Blank Then
                ' grace period indicator should be blank
                strMsg = String.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0363", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            ' check mem attributes if there
            If tsdBaseline.Year <> "" Then
                ' must be blank
                strMsg = String.Format("Year must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0364", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If

            If tsdBaseline.Quarter <> "" Then
                ' must be blank
                strMsg = String.Format("Quarter must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                RaiseMessage(MessageType.Warnings, "BQAM-0365", strMsg)

                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                bRetVal = False
            End If


            ' check use of accuracy and transmitter baseline
            If tsdFTL IsNot Nothing Then

                ' accuracy test is required for all baselines
                If tsdFTL.AccuracyTestNumber = "" Then
                    strMsg = String.Format("Accuracy test number cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                    RaiseMessage(MessageType.Warnings, "BQAM-0366", strMsg)

                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                    bRetVal = False
                End If

                ' PEI test is needed when pt, cf, gf are used
                If bPEITestRequired Then
                    ' PEI is required
                    If tsdFTL.PEITestNumber = "" Then
                        strMsg = String.Format("PEI test number cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        RaiseMessage(MessageType.Warnings, "BQAM-0367", strMsg)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If
                Else
                    ' The PEI number must be filled exactly when bPEITestRequired is True. A
                    ' baseline whose active components use none of PT, CF or GF therefore fails if
                    ' it names a PEI test.
                    If tsdFTL.PEITestNumber <> "" Then
                        ' PEI is not required
                        strMsg = String.Format("PEI test number must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        RaiseMessage(MessageType.Warnings, "BQAM-0368", strMsg)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If
                End If

                ' average load is required
                If tsdFTL.AverageLoad_ Is Nothing Then
                    strMsg = String.Format("The Average Load cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                    RaiseMessage(MessageType.Warnings, "BQAM-0369", strMsg)

                    If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                    bRetVal = False
                End If

                ' use of flow-to-load ratio
                If tsdFTL.FuelFlowToLoadUOMCode <> FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NullValue Then
                    ' flow-to-load ratio is used
                    If tsdFTL.AverageFuelFlowRate_ Is Nothing Then
                        ' From here on, ratio findings are recorded only in errors, with no
                        ' RaiseMessage. When a flow-to-load unit code is given, the average fuel
                        ' flow rate and the baseline ratio must both be present.
                        strMsg = String.Format("The Average Fuel Flow Rate cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                    If tsdFTL.BaselineFuelFlowToLoadRatio_ Is Nothing Then
                        strMsg = String.Format("The Baseline Fuel Flow-to-Load Ratio cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                    ' Allowed unit codes depend on the system. Gas flow accepts only Item1, Item4
                    ' and Item7. An oil flow BFL system in a plan not reporting under the Acid
                    ' Rain Program accepts only Item3, Item5 and Item6. Any other system accepts
                    ' every code except Item1, Item4 and Item7. For example, Item5 fails on a gas
                    ' system but passes on an oil system of another type.
                    If system.IsGasFlowSystem_ Then
                        ' may need to trap of heat rate is used, will show other checks
                        Select Case tsdFTL.FuelFlowToLoadUOMCode
                            Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                                ' valid codes
                            Case Else
                                ' invalid
                                strMsg = String.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                        End Select
                    ElseIf system.IsOilFlowSystem_ AndAlso system.SystemTypeCode = SystemTypeCodeType.BFL AndAlso mp.ReportsAcidRainProgram_ = False Then

                        ' BFL systems that do not report under the Acid Rain Program
                        Select Case tsdFTL.FuelFlowToLoadUOMCode
                            Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                                ' valid codes
                            Case Else
                                ' invalid
                                strMsg = String.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                        End Select
                    Else
                        ' gas flow units are not allowed
                        Select Case tsdFTL.FuelFlowToLoadUOMCode
                            Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4, FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                                strMsg = String.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                                If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                                bRetVal = False
                            Case Else
                                ' valid codes
                        End Select
                    End If

                Else

                    ' Without a unit code, both ratio values must be absent; each one present
                    ' fails the baseline.
                    If tsdFTL.AverageFuelFlowRate_ IsNot Nothing Then
                        strMsg = String.Format("The Average Fuel Flow Rate must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                    If tsdFTL.BaselineFuelFlowToLoadRatio_ IsNot Nothing Then
                        strMsg = String.Format("The Baseline Fuel Flow-to-Load Ratio must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                End If

                ' use of heat rate ratio
                If tsdFTL.GHRUnitsOfMeasureCode <> GHRUnitsOfMeasureCodeType.NullValue Then
                    ' the ghr is used
                    If tsdFTL.AverageHourlyHeatInputRate_ Is Nothing Then
                        ' The heat-rate pair follows the same pattern. A GHR unit code requires
                        ' AverageHourlyHeatInputRate_ and BaselineGHR_, and without one both must
                        ' be absent. This block is independent of the ratio block, so a baseline
                        ' may supply both.
                        strMsg = String.Format("The Average Heat Rate cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                    If tsdFTL.BaselineGHR_ Is Nothing Then
                        strMsg = String.Format("The Baseline GHR cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)

                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                Else

                    ' averagehr and baselineGHR must be blank
                    If tsdFTL.AverageHourlyHeatInputRate_ IsNot Nothing Then
                        strMsg = String.Format("The Average Heat Rate must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                    If tsdFTL.BaselineGHR_ IsNot Nothing Then
                        strMsg = String.Format("The Baseline GHR must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemID)
                        If errors IsNot Nothing Then errors.Add(New FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.USPID, tsdBaseline.MonitoringSystemID, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg))
                        bRetVal = False
                    End If

                End If

            End If

            Return bRetVal

        End Function

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Picks the baseline for one analysis. A candidate must have the same MonitoringSystemID
        ''' (the unit/pipe ID is not compared), type FFTLB, an end hour that is absent or earlier
        ''' than the end of the analysis quarter, and readable first items on both the analysis and
        ''' the baseline. Among the candidates, the latest begin hour wins. Returns Nothing if there
        ''' is no candidate, if the analysis is not FFTL, or if it has no first quarter date.
        ''' </summary>
        Private Function FindBaselineTestSummaryForAnalysis(ByVal tsdAnalysis As TestSummaryData, _
                                                            ByVal tsdBaselines As List(Of TestSummaryData)) As TestSummaryData

            Dim tsdBestBaseline As TestSummaryData = Nothing
            Dim dtmCheckEndDate As DateTime = DateTime.MinValue

            ' find the most recent baseline start time that is before the analysis time
            If tsdAnalysis.TestTypeCode = TestTypeCodeType.FFTL AndAlso tsdAnalysis.FirstDateInQuarter_ IsNot Nothing Then
                dtmCheckEndDate = GetLastDateTimeInQuarter(tsdAnalysis.FirstDateInQuarter_.Value) ' does not check for aa events that might extend into the quarter being checked, that is a reasonable condition
            Else
                Return Nothing ' not an analysis to check
            End If

            ' A null baseline list is treated as empty, so the function returns Nothing.
            For Each tsdBase In If(tsdBaselines, New List(Of TestSummaryData))

                ' make sure same system and try to find most recent
                If tsdAnalysis.MonitoringSystemID = tsdBase.MonitoringSystemID AndAlso _
                    tsdBase.TestTypeCode = TestTypeCodeType.FFTLB Then

                    ' A baseline whose end hour is at or after the end of the analysis quarter is
                    ' passed over. One with no end hour stays a candidate.
                    If tsdBase.EndDateHour_ IsNot Nothing AndAlso tsdBase.EndDateHour_ >= dtmCheckEndDate Then
                        Continue For ' skip this one, test may still be in progress
                    End If

                    ' get the fftl baseline data
                    Dim tsdFTLTestData As FuelFlowToLoadTestData = Nothing
                    Dim tsdFTLBaselineData As FuelFlowToLoadBaselineData = Nothing

                    ' The analysis item is cast inside the loop. If the analysis has no readable
                    ' first item, no baseline is ever chosen, and CheckAnalysisOneTest receives
                    ' Nothing as its baseline.
                    If tsdAnalysis.Items.Count > 0 Then tsdFTLTestData = TryCast(tsdAnalysis.Items.Item(0), FuelFlowToLoadTestData)
                    If tsdBase.Items.Count > 0 Then tsdFTLBaselineData = TryCast(tsdBase.Items.Item(0), FuelFlowToLoadBaselineData)

                    ' check that the data is there, if not just continue on, the error message will be generated elsewhere
                    If tsdFTLTestData IsNot Nothing AndAlso tsdFTLBaselineData IsNot Nothing Then

                        ' preserve mem or mact or cert sequence and assignment of analysis to baselines
                        If tsdBestBaseline IsNot Nothing AndAlso tsdBase.BeginDateHour_.GetValueOrDefault < tsdBestBaseline.BeginDateHour_.GetValueOrDefault Then Continue For

                        ' A later candidate replaces the current one unless its begin hour is
                        ' earlier, so on equal begin hours the one later in the list wins. A
                        ' missing begin hour counts as DateTime.MinValue and loses to any
                        ' candidate that has one.
                        tsdBestBaseline = tsdBase

                    End If
                End If

            Next

            ' return results, if any
            Return tsdBestBaseline

        End Function


        ''' <summary>
        ''' Search monitoring plan for a unit/stack-pipe with a specified system
        ''' </summary>
        ''' <param name="mp"></param>
        ''' <param name="strUSPID"></param>
        ''' <param name="strMID"></param>
        ''' <returns></returns>
        ''' <remarks> Includes systems associated with locations</remarks>
        Public Function FindSystem(ByVal mp As MonitoringPlan, ByVal strUSPID As String, ByVal strMID As String) As MonitoringSystemData

            ' find the system data in the monitoring plan
            For Each locInfo As MonitoringLocationData In mp.MonitoringLocationData
                ' An empty strUSPID matches every location, so the first system with the ID
                ' anywhere in the plan is returned. Within a location, unit systems are searched
                ' before stack-pipe systems, and the first ID match wins.
                If strUSPID = "" OrElse locInfo.USPID = strUSPID Then

                    For Each unitInfo As UnitData In locInfo.UnitData

                        For Each msInfo As MonitoringSystemData In unitInfo.MonitoringSystemData
                            If msInfo.MonitoringSystemID = strMID Then Return msInfo
                        Next

                    Next

                    For Each spInfo As StackPipeData In locInfo.StackPipeData

                        For Each msInfo As MonitoringSystemData In spInfo.MonitoringSystemData
                            If msInfo.MonitoringSystemID = strMID Then Return msInfo
                        Next

                    Next

                End If
            Next

            ' no system found
            Return Nothing

        End Function

        ''' <summary>
        ''' Counts the entries of the unit's Unit_Time series that are above zero. Returns Nothing
        ''' when no item of the expected type exists under the assembled name.
        ''' </summary>
        Private Function FindOperatingHours(ByVal mp As MonitoringPlan, ByVal strUSPID As String, ByVal dpaRawData As DPADictionary) As Integer?

            ' get data item name
            Dim hourlyParam As BreezeHourlyParameterEnum = BreezeHourlyParameterEnum.Unit_Time
            ' Only data stored under this name, built from the ORIS code, USPID and Unit_Time, is
            ' found.
            Dim itemName As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, strUSPID, hourlyParam, Nothing)

            ' get data
            Dim dpaqData As DPANumeric(Of TermiteDecimal) = Nothing

            ' Data are read only when the registered type for Unit_Time is TermiteDecimal. The
            ' TryCast below returns Nothing for an item that is missing or of another type. The
            ' function then returns Nothing, which CheckForExtraneousFFTLAnalysis treats as not
            ' operating.
            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(hourlyParam) IsNot GetType(TermiteDecimal) Then
                RaiseMessage(MessageType.Errors, "BQAM-0189", String.Format("Invalid Breeze data type specified for time data retrieval of USP '{0}'.", strUSPID))
            Else
                ' currently TermiteDecimal
                dpaqData = TryCast(dpaRawData.ItemOrNothing(itemName), DPANumeric(Of TermiteDecimal))
                If dpaqData Is Nothing Then
                    RaiseMessage(MessageType.Errors, "BQAM-0190", String.Format("Unable to retrieve operating time data for USP '{0}', invalid type casting of raw data.", strUSPID))
                    Return Nothing
                End If
            End If

            ' find number of hours operating
            Dim iHoursOperating As Integer = 0
            ' Counts the entries whose GetValueOrDefault is above zero. For values 1.0, 0 and 0.25
            ' the result is 2; an entry of exactly 0 is never counted.
            For iX As Integer = 0 To dpaqData.Count - 1

                If dpaqData.GetValue(iX).GetValueOrDefault > 0 Then iHoursOperating += 1

            Next

            ' return results
            Return iHoursOperating

        End Function

#End Region

    End Module

End Namespace
