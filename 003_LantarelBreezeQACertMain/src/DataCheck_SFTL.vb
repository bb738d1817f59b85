' Checks stack flow-to-load quality-assurance test summaries against a monitoring plan and a
' period of hourly raw data. Each problem is raised through MessageRaising and, when the caller
' passes a list, also recorded as an SFTLConflicts entry. CheckSFTLReferences pairs each reference
' test with the RATA test it names, using FindRATATestSummaryForReference, and validates each pair
' in CheckReferenceOneTest. CheckSFTLAnalysis pairs each analysis check with the latest earlier
' reference at the same level, using FindReferenceTestSummaryForAnalysis, and validates it in
' CheckAnalysisOneTest. CheckForMissingOrExtraneousSFTLAnalysis works out which flow systems need
' a check from operating hours and flow MID usage (FindRequiredSFTLChecks, FindOperatingHours,
' FindFlowMIDUsage) and compares that set with the checks submitted. Each public entry point first
' clears the caller's list, so the list holds only the conflicts of the latest call, and returns
' False when anything counted as a failure was found.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.QACertMain
    ''' <summary>
    ''' The module holds no fields other than constants, so its functions share no state between
    ''' calls and can be called in any order.
    ''' </summary>
    Public Module DataCheck_SFTL
        ''' <summary>
        ''' Operating-hour threshold used by FindRequiredSFTLChecks. A unit, stack or pipe needs
        ''' flow-to-load checks only when at least this many hours of the period have operating time
        ''' above zero, so 167 such hours exempt it and 168 do not.
        ''' </summary>
        Private Const MCONST_OPHOURS_QAQUARTER As Integer = 168

        ''' <summary>
        ''' Validates flow-to-load reference tests in four passes: collect references on FLOW
        ''' systems, attach the RATA test each one names, validate each pair, then reject repeated
        ''' test numbers. Tests of other types are skipped with an informational message and do not
        ''' affect the result. Duplicate dictionary entries and unreadable RATA data only raise
        ''' messages; they leave the returned value unchanged.
        ''' </summary>
        Public Function CheckSFTLReferences(mpMonPlan As MonitoringPlan, tsdReferenceTests As List(Of TestSummaryData), tsdRATATests As List(Of TestSummaryData), Optional errors As List(Of SFTLConflicts) = Nothing) As Boolean
            Dim bSuccess As Boolean = True
            Dim strTemp As String = ""
            ' Maps each accepted reference test to its RATA test. Values start as Nothing and are
            ' filled in during the second pass.
            Dim dictTestsWithRATA = New Dictionary(Of TestSummaryData, TestSummaryData)

            ' Clearing here means that conflicts collected by an earlier call on the same list are
            ' lost. From this point the list is only appended to, including by
            ' CheckReferenceOneTest.
            If errors IsNot Nothing Then errors.Clear()
            ' Without a plan no system can be resolved. The function therefore stops before
            ' reading the test list and returns False, leaving the errors list empty.
            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0040", "Cannot check SFTL data without supplying a Monitoring Plan.")
                Return False
            End If

            'Ensure that systems have appropriate references
            If tsdReferenceTests IsNot Nothing Then
                For Each tsd In tsdReferenceTests
                    If tsd.TestTypeCode = TestTypeCodeType.C12_0_STACK_FLOW_TO_LOAD_REF Then
                        ' FindSystem searches only locations whose USPID equals the test's USPID.
                        ' The exception is an empty USPID, which makes FindSystem return the first
                        ' system with that ID anywhere in the plan.
                        Dim ms = FindSystem(mpMonPlan, tsd.USPID, tsd.MonitoringSystemID)
                        If ms IsNot Nothing Then
                            If ms.SystemTypeCode = SystemTypeCodeType.FLOW Then
                                ' A test that is already a key is reported but not added again,
                                ' and this does not affect the result. Whether two summaries count
                                ' as the same key depends on how TestSummaryData defines equality.
                                If Not dictTestsWithRATA.ContainsKey(tsd) Then
                                    dictTestsWithRATA.Add(tsd, Nothing)
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0041", String.Format("Unable to add test '{0}' for system '{1}' to Reference collection because of duplication of entries.", tsd.TestNumber, tsd.MonitoringSystemID))
                                End If
                            Else
                                ' A reference on a non-FLOW system is left out of every later
                                ' pass, so it gets no RATA pairing and no field validation; it is
                                ' recorded only as a warning conflict.
                                strTemp = String.Format("Test '{0}' for system '{1}' is of type '{2}' and should not have a Flow-to-Load Reference.", tsd.TestNumber, tsd.MonitoringSystemID, ms.SystemTypeCode.ToString)
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0042", strTemp)
                                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                                bSuccess = False
                            End If
                        Else
                            ' An unresolvable system is recorded as a Serious conflict even though
                            ' the raised message is only a Warning. The message severity and the
                            ' conflict severity are chosen separately at each call site.
                            strTemp = String.Format("Cannot find System '{0}' for Unit/Stack '{1}' in Monitoring Plan.", tsd.MonitoringSystemID, tsd.USPID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0043", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    Else
                        ' Because other test types are tolerated, callers may pass a mixed list;
                        ' tests of those types are never validated here.
                        MessageRaising.RaiseMessage(SeverityLevel.Informational, "BQAM-0044", String.Format("Ignoring test type '{0}' of test '{1}' for Stack Flow-to-Load Reference checking.", FirstEnumName(tsd.TestTypeCode), tsd.TestNumber))
                    End If
                Next
            End If

            'Find appropriate RATA summaries
            Dim lstRefTests(dictTestsWithRATA.Keys.Count - 1) As TestSummaryData
            ' The keys are copied to an array first because assigning dictionary values while
            ' enumerating its Keys collection can invalidate the enumerator. With no accepted
            ' references, Count - 1 is -1 and VB creates an empty array, so the loop does nothing.
            dictTestsWithRATA.Keys.CopyTo(lstRefTests, 0)
            For Each tsd In lstRefTests
                ' Without RATA tests each reference keeps Nothing and is reported as having no
                ' readable RATA summary.
                If tsdRATATests IsNot Nothing Then dictTestsWithRATA(tsd) = FindRATATestSummaryForReference(tsd, tsdRATATests)
            Next

            'Check individual summaries/data
            For Each tsdRef In dictTestsWithRATA.Keys
                ' VB's And evaluates both operands, so every reference is validated and reports
                ' its conflicts even after an earlier one has failed. Using AndAlso instead would
                ' skip the remaining validations.
                bSuccess = bSuccess And CheckReferenceOneTest(mpMonPlan, tsdRef, dictTestsWithRATA(tsdRef), errors)
            Next

            'Ensure no repeated flow-to-load IDs
            Dim strAllTestNumbers As String = "|@|"
            ' Test numbers are collected in one string with '|@|' on both sides of each number.
            ' For the numbers A1, A12, A1 the string grows to |@|A1|@| and then to |@|A1|@|A12|@|,
            ' and the third lookup for |@|A1|@| is found. A1 never matches inside A12 because the
            ' delimiters enclose whole numbers.
            For Each tsd In dictTestsWithRATA.Keys
                Dim strCurrTestNumber As String = tsd.TestNumber & "|@|"
                If strAllTestNumbers.Contains("|@|" & strCurrTestNumber) Then
                    strTemp = String.Format("Duplicate Stack Flow-to-Low Reference ID '{0}' found for system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                    ' Only the second and later occurrences of a number are reported; the first
                    ' test with that number stays accepted. String.Contains compares ordinally, so
                    ' numbers that differ only in letter case are treated as distinct.
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0045", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                Else
                    strAllTestNumbers &= strCurrTestNumber
                End If
            Next

            Return bSuccess
        End Function

        ''' <summary>
        ''' Uses the same four-pass structure as CheckSFTLReferences, but applies it to flow-to-load
        ''' analysis checks and pairs each with a reference test instead of a RATA test. A final
        ''' pass makes any analysis whose result code is C03_FAILED count as a failure. As a result,
        ''' a correctly reported failed check still makes the call return False.
        ''' </summary>
        Public Function CheckSFTLAnalysis(mpMonPlan As MonitoringPlan, tsdAnalysisTests As List(Of TestSummaryData), tsdReferenceTests As List(Of TestSummaryData), Optional errors As List(Of SFTLConflicts) = Nothing) As Boolean
            Dim bSuccess As Boolean = True
            Dim strTemp As String = ""
            ' Maps each accepted analysis check to the reference chosen for it. A value stays
            ' Nothing when no reference list is supplied or none matches, and CheckAnalysisOneTest
            ' then reports the reference data as unreadable.
            Dim dictTestsWithReference = New Dictionary(Of TestSummaryData, TestSummaryData)

            If errors IsNot Nothing Then errors.Clear()
            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0046", "Cannot check SFTL data without supplying a Monitoring Plan.")
                Return False
            End If

            'Ensure that systems have appropriate analyses
            If tsdAnalysisTests IsNot Nothing Then
                For Each tsd In tsdAnalysisTests
                    ' Only C06 checks on FLOW systems are validated.
                    ' CheckForMissingOrExtraneousSFTLAnalysis filters on the same test type.
                    If tsd.TestTypeCode = TestTypeCodeType.C06_STACK_FLOW_TO_LOAD_CHECK Then
                        Dim ms = FindSystem(mpMonPlan, tsd.USPID, tsd.MonitoringSystemID)
                        If ms IsNot Nothing Then
                            If ms.SystemTypeCode = SystemTypeCodeType.FLOW Then
                                If Not dictTestsWithReference.ContainsKey(tsd) Then
                                    dictTestsWithReference.Add(tsd, Nothing)
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0047", String.Format("Unable to add test '{0}' for system '{1}' to analysis collection because of duplication of entries.", tsd.TestNumber, tsd.MonitoringSystemID))
                                End If
                            Else
                                strTemp = String.Format("Test '{0}' for system '{1}' is of type '{2}' and should not have a Flow-to-Load Analysis.", tsd.TestNumber, tsd.MonitoringSystemID, ms.SystemTypeCode.ToString)
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0048", strTemp)
                                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                                bSuccess = False
                            End If
                        Else
                            strTemp = String.Format("Cannot find System '{0}' for Unit/Stack '{1}' in Monitoring Plan.", tsd.MonitoringSystemID, tsd.USPID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0049", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Informational, "BQAM-0050", String.Format("Ignoring test type '{0}' of test '{1}' for Stack Flow-to-Load Analysis checking.", FirstEnumName(tsd.TestTypeCode), tsd.TestNumber))
                    End If
                Next
            End If

            'Find appropriate References
            Dim lstRefTests(dictTestsWithReference.Keys.Count - 1) As TestSummaryData
            ' Uses the same key copy as CheckSFTLReferences. Here each value becomes the latest
            ' earlier reference at the same operating level, or stays Nothing.
            dictTestsWithReference.Keys.CopyTo(lstRefTests, 0)
            For Each tsd In lstRefTests
                If tsdReferenceTests IsNot Nothing Then dictTestsWithReference(tsd) = FindReferenceTestSummaryForAnalysis(tsd, tsdReferenceTests)
            Next

            'Check individual summaries/data
            For Each tsdAnalysis In dictTestsWithReference.Keys
                ' The non-short-circuit And makes every analysis report its own conflicts, even
                ' after an earlier analysis has failed.
                bSuccess = bSuccess And CheckAnalysisOneTest(mpMonPlan, tsdAnalysis, dictTestsWithReference(tsdAnalysis), errors)
            Next

            'Ensure no repeated flow-to-load IDs
            Dim strAllTestNumbers As String = "|@|"
            ' Repeated numbers are found with the same delimiter scheme as in CheckSFTLReferences.
            ' The numbers compared here are the analysis tests' own TestNumber values.
            For Each tsd In dictTestsWithReference.Keys
                Dim strCurrTestNumber As String = tsd.TestNumber & "|@|"
                If strAllTestNumbers.Contains("|@|" & strCurrTestNumber) Then
                    strTemp = String.Format("Duplicate Stack Flow-to-Low Reference ID '{0}' found for system '{1}'.", tsd.TestNumber, tsd.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0051", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsd.USPID, tsd.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                Else
                    strAllTestNumbers &= strCurrTestNumber
                End If
            Next

            'Make sure tests passed
            For Each tsdTest In dictTestsWithReference.Keys
                'Test must pass
                If tsdTest.TestResultCode = TestSummaryTestResultCodeType.C03_FAILED Then
                    ' A failed analysis counts against the result and is recorded with Failed
                    ' conflict severity, while the raised message is only Informational.
                    strTemp = String.Format("Stack Flow-to-Load test '{0}' system '{1}' failed to pass.", tsdTest.TestNumber, tsdTest.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Informational, "BQAM-0052", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Failed, tsdTest.USPID, tsdTest.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                End If
            Next

            Return bSuccess
        End Function

        ''' <summary>
        ''' Overload for a single analysis check. It wraps the check in a one-item list and calls
        ''' the list version, so it also clears errors and applies the same duplicate and
        ''' result-code passes.
        ''' </summary>
        Public Function CheckSFTLAnalysis(mpMonPlan As MonitoringPlan, tsdAnalysisTest As TestSummaryData, tsdReferenceTests As List(Of TestSummaryData), Optional errors As List(Of SFTLConflicts) = Nothing) As Boolean
            Dim lstAnalysisTest = New List(Of TestSummaryData)
            lstAnalysisTest.Add(tsdAnalysisTest)

            Return CheckSFTLAnalysis(mpMonPlan, lstAnalysisTest, tsdReferenceTests, errors)
        End Function

        '<returns>The MonitoringSystemData of the matching system; or Nothing if one cannot be found</returns>
        Public Function FindSystem(mp As MonitoringPlan, strUSPID As String, strMID As String) As MonitoringSystemData
            'Search Monitoring Locations
            For Each ml In mp.MonitoringLocationData
                ' An empty strUSPID acts as a wildcard, so every location is searched; otherwise
                ' only locations whose USPID equals it are searched. The first match wins:
                ' locations are visited in plan order, and within each location units are searched
                ' before stack pipes.
                If (strUSPID = "") OrElse (ml.USPID = strUSPID) Then
                    'Search Units
                    For Each ud In ml.UnitData
                        For Each ms As MonitoringSystemData In ud.MonitoringSystemData
                            If ms.MonitoringSystemID = strMID Then
                                Return ms
                            End If
                        Next
                    Next

                    'Search StackPipes
                    For Each spd In ml.StackPipeData
                        For Each ms As MonitoringSystemData In spd.MonitoringSystemData
                            If ms.MonitoringSystemID = strMID Then
                                Return ms
                            End If
                        Next
                    Next
                End If
            Next
            ' Nothing means that no location and system pair matched; both check functions report
            ' this as a system missing from the plan.
            Return Nothing
        End Function

        ''' <summary>
        ''' Compares the flow systems that need a flow-to-load check in the period of the raw data
        ''' with the C06 checks submitted. The first pass requires, for each system that needs a
        ''' check, one check at blank level or at the primary operating level, and sometimes one at
        ''' the secondary level. The second pass flags every submitted test that matches no such
        ''' system. Both passes count a check as in the period when its FirstDateInQuarter_ lies
        ''' between the first raw item's begin and end dates, inclusive.
        ''' </summary>
        Public Function CheckForMissingOrExtraneousSFTLAnalysis(mpMonPlan As MonitoringPlan, tsdSFTLChecks As List(Of TestSummaryData), dpasRawData As DPADictionary, Optional errors As List(Of SFTLConflicts) = Nothing) As Boolean
            Dim bSuccess As Boolean = True
            Dim strMsg As String
            Dim dtmBegin As DateTime, dtmEnd As DateTime
            Dim bStackNeedsSFTL, bSecondaryPresent, bPrimaryPresent, bSecondaryNeedsSFTL As Boolean
            Dim nllldOperatingLevel1, nllldOperatingLevel2 As LevelCodeType?
            Dim lstReqSFTL As List(Of RequiredSFTLCheck)
            Dim mlData As MonitoringLoadData

            If errors IsNot Nothing Then errors.Clear()
            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0053", "Cannot check for missing Stack Flow-to-Load Checks without supplying a Monitoring Plan.")
                Return False
            End If
            ' The period bounds and the operating hours both come from the raw data, so nothing
            ' can be decided without it.
            If dpasRawData Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0054", "Cannot check for missing Stack Flow-to-Load Checks without supplying operational data.")
                Return False
            End If

            ' Computed once; the same list serves both the missing pass and the extraneous pass.
            lstReqSFTL = FindRequiredSFTLChecks(mpMonPlan, dpasRawData)

            ' The period is taken from FirstItem alone, the same bounds FindRequiredSFTLChecks
            ' uses. Callers must therefore supply raw data whose first item spans the period to
            ' check.
            dtmBegin = dpasRawData.FirstItem.BeginDate
            dtmEnd = dpasRawData.FirstItem.EndDate
            'First check for systems that need measurements
            '***************************************************************************
            For Each reqItem In lstReqSFTL
                ' All flags and levels are reset for each required system, so nothing carries over
                ' from the previous one.
                bStackNeedsSFTL = False
                nllldOperatingLevel1 = Nothing
                bSecondaryNeedsSFTL = False
                bSecondaryPresent = False
                bPrimaryPresent = False
                nllldOperatingLevel2 = Nothing

                'First determine the operating levels
                Dim stack = mpMonPlan.FindUnitStackPipe_(reqItem.USPID)
                mlData = Nothing
                ' The monitoring load record in force at the end of the period decides the levels.
                ' With no stack or no load record, both levels stay Nothing and
                ' bSecondaryNeedsSFTL stays False, so only checks with a blank operating level can
                ' satisfy the requirement.
                If stack IsNot Nothing Then mlData = stack.FindMonitorLoad_(dtmEnd)
                If mlData IsNot Nothing Then
                    'determine primary level
                    nllldOperatingLevel1 = mlData.NormalLevelCode
                    'determine secondary level
                    If mlData.SecondNormalIndicator = XmlMonPlan.IndicatorType.Indicator_1 Then
                        ' A second normal level sets bSecondaryNeedsSFTL to True, even if that
                        ' level later turns out to be ZERO or empty.
                        nllldOperatingLevel2 = mlData.SecondLevelCode
                        bSecondaryNeedsSFTL = True

                        'Swap primary and secondary to avoid empty primary levels
                        If (Not nllldOperatingLevel1.HasValue) OrElse (nllldOperatingLevel1.Value = LevelCodeType.ZERO) Then
                            ' An empty or ZERO primary is replaced by the secondary, which then no
                            ' longer counts as a separate level, although bSecondaryNeedsSFTL
                            ' stays True.
                            nllldOperatingLevel1 = nllldOperatingLevel2
                            nllldOperatingLevel2 = Nothing
                        ElseIf nllldOperatingLevel2.HasValue AndAlso (nllldOperatingLevel2.Value <> LevelCodeType.ZERO) Then
                            ' The swap happens whenever the secondary is LOW_LEVEL, or when the
                            ' primary is HIGH_LEVEL and the secondary is anything else. For
                            ' example, primary HIGH_LEVEL with secondary LOW_LEVEL becomes primary
                            ' LOW_LEVEL and secondary HIGH_LEVEL. A primary that is neither
                            ' HIGH_LEVEL nor LOW_LEVEL, paired with a HIGH_LEVEL secondary, is
                            ' left as it is.
                            If ((nllldOperatingLevel1.Value = LevelCodeType.HIGH_LEVEL) AndAlso (nllldOperatingLevel2.Value <> LevelCodeType.HIGH_LEVEL)) OrElse _
                               ((nllldOperatingLevel1.Value <> LevelCodeType.LOW_LEVEL) AndAlso (nllldOperatingLevel2.Value = LevelCodeType.LOW_LEVEL)) OrElse _
                               (nllldOperatingLevel2.Value = LevelCodeType.LOW_LEVEL) Then
                                Dim nllldTemp As LevelCodeType? = nllldOperatingLevel1
                                nllldOperatingLevel1 = nllldOperatingLevel2
                                nllldOperatingLevel2 = nllldTemp
                            End If
                        End If
                    End If

                    'Combine ZERO with nothing
                    If nllldOperatingLevel1.HasValue AndAlso nllldOperatingLevel1.Value = LevelCodeType.ZERO Then nllldOperatingLevel1 = Nothing
                    ' After this, neither level is ZERO, so a ZERO stored in the plan never
                    ' matches a check's operating level.
                    If nllldOperatingLevel2.HasValue AndAlso nllldOperatingLevel2.Value = LevelCodeType.ZERO Then nllldOperatingLevel2 = Nothing
                End If

                ' Every submitted check is scanned for the required system. Several checks may
                ' match, and each one adds to the flags.
                For Each tsdCheck In tsdSFTLChecks
                    ' Matching uses the exact USPID and system ID plus the period window. A check
                    ' without FirstDateInQuarter_ is compared as DateTime.MinValue and so falls
                    ' before any later period start.
                    If (tsdCheck.TestTypeCode = TestTypeCodeType.C06_STACK_FLOW_TO_LOAD_CHECK) AndAlso _
                       (tsdCheck.USPID = reqItem.USPID) AndAlso _
                       (tsdCheck.MonitoringSystemID = reqItem.MID) AndAlso _
                       (tsdCheck.FirstDateInQuarter_.GetValueOrDefault >= dtmBegin) AndAlso (tsdCheck.FirstDateInQuarter_.GetValueOrDefault <= dtmEnd) Then
                        Dim flc As FlowToLoadCheckData = Nothing
                        ' Only the first item is examined. A check with no items, or whose first
                        ' item is not FlowToLoadCheckData, is ignored here but can still escape
                        ' the extraneous report below, which looks only at summary fields.
                        If tsdCheck.Items.Count > 0 Then flc = TryCast(tsdCheck.Items(0), FlowToLoadCheckData)
                        If flc IsNot Nothing Then
                            'Test the measured level
                            If flc.OperatingLevelCode = FlowToLoadCheckOperatingLevelCodeType.Blank Then
                                bStackNeedsSFTL = True
                                If bSecondaryNeedsSFTL AndAlso ((tsdCheck.TestResultCode = TestSummaryTestResultCodeType.C02_CHECK_NA) OrElse (tsdCheck.TestResultCode = TestSummaryTestResultCodeType.C04_RECALC_FS)) Then
                                    bSecondaryPresent = True
                                End If
                                Continue For
                            ElseIf nllldOperatingLevel1.HasValue AndAlso (FirstEnumName(flc.OperatingLevelCode) = FirstEnumName(nllldOperatingLevel1.GetValueOrDefault)) Then
                                bStackNeedsSFTL = True
                                If bSecondaryNeedsSFTL AndAlso ((tsdCheck.TestResultCode = TestSummaryTestResultCodeType.C02_CHECK_NA) OrElse (tsdCheck.TestResultCode = TestSummaryTestResultCodeType.C04_RECALC_FS)) Then
                                    bSecondaryPresent = True
                                End If
                                Continue For
                            ElseIf nllldOperatingLevel2.HasValue AndAlso (FirstEnumName(flc.OperatingLevelCode) = FirstEnumName(nllldOperatingLevel2.GetValueOrDefault)) Then
                                bPrimaryPresent = True
                            End If
                        End If

                    End If
                Next

                ' Example: the plan has levels LOW_LEVEL and HIGH_LEVEL, and there is one check at
                ' LOW_LEVEL with result C02_CHECK_NA. bStackNeedsSFTL and bSecondaryPresent become
                ' True while bPrimaryPresent stays False, so the secondary-level message is
                ' raised. Adding a HIGH_LEVEL check sets bPrimaryPresent and removes that message.
                If Not bStackNeedsSFTL Then
                    strMsg = String.Format("Required Stack Flow-to-Load check for system '{0}' not found.", reqItem.MID)
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Yes, "BQAM-0055", strMsg)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, reqItem.USPID, reqItem.MID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strMsg))
                    bSuccess = False
                ElseIf bSecondaryNeedsSFTL Then
                    ' The secondary requirement is enforced only when a matching blank or primary
                    ' check carried C02_CHECK_NA or C04_RECALC_FS. With other result codes, no
                    ' secondary check is demanded.
                    If bSecondaryPresent AndAlso (Not bPrimaryPresent) Then
                        strMsg = String.Format("Required Stack Flow-to-Load check for secondary load of system '{0}' not found.", reqItem.MID)
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Yes, "BQAM-0056", strMsg)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, reqItem.USPID, reqItem.MID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strMsg))
                        bSuccess = False
                    End If
                End If
            Next

            'Now check for systems that should not be reported
            '***************************************************************************
            For Each tsdCheck In tsdSFTLChecks
                ' A submitted test is accepted only if it is of type C06 and matches some required
                ' system within the period. Tests of any other type, or outside the period, never
                ' match and are always reported.
                Dim bTestPresent As Boolean = False
                For Each reqItem In lstReqSFTL
                    If (tsdCheck.TestTypeCode = TestTypeCodeType.C06_STACK_FLOW_TO_LOAD_CHECK) AndAlso _
                       (tsdCheck.USPID = reqItem.USPID) AndAlso _
                       (tsdCheck.MonitoringSystemID = reqItem.MID) AndAlso _
                       (tsdCheck.FirstDateInQuarter_.GetValueOrDefault >= dtmBegin) AndAlso (tsdCheck.FirstDateInQuarter_.GetValueOrDefault <= dtmEnd) Then

                        bTestPresent = True
                    End If
                Next

                ' Each unmatched test is reported separately. Both passes use the same matching
                ' condition, apart from the operating level, so a test found in the first pass is
                ' never reported here.
                If Not bTestPresent Then
                    strMsg = String.Format("Stack Flow-to-Load test '{0}' for system '{1}' should not be submitted.", tsdCheck.TestNumber, tsdCheck.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Yes, "BQAM-0057", strMsg)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdCheck.USPID, tsdCheck.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strMsg))
                    bSuccess = False
                End If
            Next

            Return bSuccess
        End Function

        '<param name="tsdReference">Flow-to-Load Reference being checked.</param>
        '<param name="tsdRATA">RATA Test that should be the same basis as the reference test.  Can be Nothing if the RATA test cannot be retrieved.</param>
        '<param name="errors">Returns in list (already initialized) a list of data integrity errors.  This list is not cleared automatically.</param> 
        '<returns>True if the test data is ok in all respects; false if any test data values are invalid.</returns>
        Private Function CheckReferenceOneTest(mp As MonitoringPlan, tsdReference As TestSummaryData, tsdRATA As TestSummaryData, errors As List(Of SFTLConflicts)) As Boolean
            ' Validation runs in this order: item count and type, RATA pairing and summary
            ' selection, comparisons against the RATA runs and summary, the summary header fields,
            ' and finally the reference item's own fields and recalculated ratio.
            Dim strTemp As String
            Dim flrd As FlowToLoadReferenceData = Nothing
            Dim rsd As RATASummaryData = Nothing
            Dim bSuccess As Boolean = True

            'Make sure Reference has exactly one test and one check
            If tsdReference.Items.Count <> 1 Then
                ' When there is more than one item, the count is reported but the first item is
                ' still read below, so later checks run on it. Zero items leave flrd as Nothing,
                ' which also triggers the unreadable message.
                strTemp = String.Format("Stack Flow-to-Load Summary tests require one Flow-to-Load Reference, test '{0}' has {1} references.", tsdReference.TestNumber, tsdReference.Items.Count)
                MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0058", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If
            ' TryCast yields Nothing for an item of another type, so a wrong item type and an
            ' empty item list are reported the same way.
            If tsdReference.Items.Count > 0 Then flrd = TryCast(tsdReference.Items(0), FlowToLoadReferenceData)
            If flrd Is Nothing Then
                strTemp = String.Format("Stack Flow-to-Load reference data is unreadable for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0059", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Get RATA Summary Data which is associated with this test
            If (tsdRATA Is Nothing) OrElse (tsdRATA.Items.Count = 0) Then
                ' Problems with the RATA pairing only raise messages: they add no conflict, leave
                ' the result unchanged, and skip the end-time, load and flow comparisons below.
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0060", String.Format("RATA summary data is unreadable for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID))
            ElseIf (flrd IsNot Nothing) AndAlso (flrd.RATATestNumber <> tsdRATA.TestNumber) Then
                ' FindRATATestSummaryForReference matches on this same number, so pairs it
                ' produces always pass this comparison.
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0061", String.Format("Stack Flow-to-Load Reference RATA test number '{0}' does not match supplied RATA test number '{1}', test '{2}' system '{3}'.", flrd.RATATestNumber, tsdRATA.TestNumber, tsdReference.TestNumber, tsdReference.MonitoringSystemID))
            Else
                ' When flrd is Nothing this branch still runs, but rsd stays Nothing and the
                ' summary message is raised.
                Dim rd As RATAData = TryCast(tsdRATA.Items(0), RATAData)
                If (rd IsNot Nothing) AndAlso (rd.RATASummaryData IsNot Nothing) AndAlso (flrd IsNot Nothing) Then
                    '316-1 can include more than one load, so need to compare operating levels
                    For Each rsdTemp In rd.RATASummaryData
                        ' The first summary whose operating level equals the reference's level is
                        ' used; any later summary at the same level is ignored.
                        If rsdTemp.OperatingLevelCode = flrd.OperatingLevelCode Then
                            rsd = rsdTemp
                            Exit For
                        End If
                    Next
                End If

                If rsd Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0565", String.Format("Unable to determine RATA summary data for appropriate load of RATA '{0}'.", tsdRATA.TestNumber))
                End If
            End If

            If (flrd IsNot Nothing) AndAlso (rsd IsNot Nothing) Then
                'Get latest run in RATA
                Dim dtRunStop As Nullable(Of DateTime) = Nothing
                ' Takes the latest end time among runs that have one. A run with no end leaves
                ' dtRunStop empty, so the next run overwrites it. Runs ending at 10:00, with no
                ' end, at 14:00 and at 12:00 give 14:00.
                For Each rrd In rsd.RATARunData
                    If Not dtRunStop.HasValue Then
                        dtRunStop = rrd.EndDateTime_
                    ElseIf rrd.EndDateTime_.HasValue AndAlso (rrd.EndDateTime_.Value > dtRunStop.Value) Then
                        dtRunStop = rrd.EndDateTime_
                    End If
                Next

                'Ensure that last run in RATA is the end of the reference test
                If tsdReference.EndDateTime_.HasValue AndAlso dtRunStop.HasValue Then
                    ' The comparison is exact to the tick; if either time is missing, no check is
                    ' made.
                    If tsdReference.EndDateTime_.GetValueOrDefault <> dtRunStop.GetValueOrDefault Then
                        strTemp = String.Format("End date/time {0} for reference summary of test '{1}' is not equal to end date/time {2} for RATA summary of test '{3}'.", tsdReference.EndDateTime_.GetValueOrDefault(), tsdReference.TestNumber, dtRunStop.GetValueOrDefault(), tsdRATA.TestNumber)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0577", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                End If

                'Verify load matches
                If flrd.AverageGrossUnitLoad_.HasValue Then
                    If rsd.AverageGrossUnitLoad_.HasValue Then
                        ' Loads must match exactly, with no rounding or tolerance. A missing value
                        ' on either side skips the comparison, and a missing reference load is
                        ' reported further down as blank.
                        If flrd.AverageGrossUnitLoad_.GetValueOrDefault <> rsd.AverageGrossUnitLoad_.GetValueOrDefault Then
                            strTemp = String.Format("Average Load {0} for reference data of test '{1}' is not equal to average load {2} for RATA summary of test '{3}'.", flrd.AverageGrossUnitLoad_.GetValueOrDefault, tsdReference.TestNumber, rsd.AverageGrossUnitLoad_.GetValueOrDefault, tsdRATA.TestNumber)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0578", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    End If
                End If

                'Verify flow matches
                If flrd.AverageReferenceMethodFlow_.HasValue Then
                    If rsd.MeanRATAReferenceValue_.HasValue Then
                        ' The RATA mean is rounded with Math.Round's default round-half-to-even
                        ' rule before comparing, so a mean of 1234.5 must be reported as 1234 and
                        ' a mean of 1235.5 as 1236. The reference flow itself is not rounded, so a
                        ' reported flow with a fractional part never matches.
                        If flrd.AverageReferenceMethodFlow_.GetValueOrDefault <> Math.Round(rsd.MeanRATAReferenceValue_.GetValueOrDefault) Then
                            strTemp = String.Format("Average flow {0} for reference data of test '{1}' is not equal to average flow {2} for RATA summary of test '{3}'.", flrd.AverageReferenceMethodFlow_.GetValueOrDefault, tsdReference.TestNumber, rsd.MeanRATAReferenceValue_.GetValueOrDefault, tsdRATA.TestNumber)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0579", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    End If
                End If
            End If

            'Test Number
            If tsdReference.TestNumber = "" Then
                ' These header checks run even when the item or the RATA data was unreadable. VB
                ' treats Nothing as equal to an empty string, so a Nothing test number also counts
                ' as blank here.
                strTemp = String.Format("Test Number cannot be blank for system '{0}'.", tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0062", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Monitoring System ID
            If String.IsNullOrEmpty(tsdReference.MonitoringSystemID) Then
                ' A blank system ID is recorded as a warning conflict but does not affect the
                ' returned value.
                strTemp = String.Format("Monitoring system ID cannot be blank for test '{0}'.", tsdReference.TestNumber)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0580", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test End Date/Time
            If String.IsNullOrEmpty(tsdReference.EndDate) OrElse (tsdReference.EndHour = "") OrElse (tsdReference.EndMinute = "") Then
                ' EndDate is tested with IsNullOrEmpty, while hour and minute are compared with an
                ' empty string; in VB both treat Nothing as blank.
                strTemp = String.Format("Test end date/time cannot be blank for test '{0}'.", tsdReference.TestNumber)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0581", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'System/Component ID
            If Not String.IsNullOrEmpty(tsdReference.ComponentID) Then
                ' Any non-empty ComponentID counts against the result, unlike most of the header
                ' checks that follow.
                strTemp = String.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0063", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Span Scale Code
            If tsdReference.SpanScaleCode <> SpanScaleCodeType.Blank Then
                strTemp = String.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0064", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Reason Code
            If tsdReference.TestReasonCode <> TestReasonCodeType.Blank Then
                strTemp = String.Format("Test Reason Code must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0065", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Description
            If tsdReference.TestDescription <> "" Then
                strTemp = String.Format("Test description must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0066", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Result Code
            If tsdReference.TestResultCode <> TestSummaryTestResultCodeType.Blank Then
                strTemp = String.Format("Test Result Code must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0067", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Begin Date/Time
            If (Not String.IsNullOrEmpty(tsdReference.BeginDate)) OrElse (Not String.IsNullOrEmpty(tsdReference.BeginHour)) OrElse (Not String.IsNullOrEmpty(tsdReference.BeginMinute)) Then
                ' Filling any one of the three begin parts is enough to raise the warning.
                strTemp = String.Format("Begin Date/Time must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0068", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Grace Period Indicator
            If tsdReference.GracePeriodIndicator <> XmlQACert.IndicatorType.Blank Then
                strTemp = String.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0070", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Year/Quarter
            If (tsdReference.Year <> "") OrElse (tsdReference.Quarter <> "") Then
                ' Filling either the year or the quarter raises the warning.
                strTemp = String.Format("Year/Quarter must be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0071", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Make sure flrd has data before trying to check it
            If flrd IsNot Nothing Then
                'RATA Test Number
                If String.IsNullOrEmpty(flrd.RATATestNumber) Then
                    ' The checks in this block need the reference item and are skipped entirely
                    ' when flrd is Nothing, which has already been reported as unreadable.
                    strTemp = String.Format("RATA test number cannot be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0576", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                End If

                'Avg Unit Load
                If Not flrd.AverageGrossUnitLoad_.HasValue Then
                    ' A missing load is reported here and counts against the result. The zero-load
                    ' branch below does not report it a second time.
                    strTemp = String.Format("Unit load cannot be blank for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0575", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                End If

                'Avg Flow/ Avg Hourly Heat
                If flrd.AverageReferenceMethodFlow_.HasValue AndAlso flrd.AverageHourlyHeatInputRate_.HasValue Then
                    ' Exactly one of flow and heat input must be present. The branches are ordered
                    ' so that a ratio is computed only when exactly one is present and the load is
                    ' non-zero, which rules out division by zero.
                    strTemp = String.Format("Test '{0}' system '{1}' should report either a flow or heat rate, not both.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0574", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                ElseIf (Not flrd.AverageReferenceMethodFlow_.HasValue) AndAlso (Not flrd.AverageHourlyHeatInputRate_.HasValue) Then
                    strTemp = String.Format("A flow or heat rate reference is required for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0573", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False

                    'Reference Ratio
                ElseIf flrd.AverageGrossUnitLoad_.GetValueOrDefault() = 0 Then
                    ' GetValueOrDefault turns a missing load into 0, so this branch also catches
                    ' the missing case. The HasValue test keeps that case from being reported
                    ' again, since it was already reported as blank above.
                    If flrd.AverageGrossUnitLoad_.HasValue Then
                        strTemp = String.Format("Unit load cannot be zero for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0572", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                ElseIf flrd.AverageReferenceMethodFlow_.HasValue Then
                    Dim decRatio As Decimal

                    ' The flow is multiplied by 0.00001 and divided by the load, then rounded to
                    ' two places with round-half-to-even. A flow of 12,000,000 with a load of 400
                    ' gives 120 / 400 = 0.30, so the reported ratio must be exactly 0.30.
                    decRatio = flrd.AverageReferenceMethodFlow_.GetValueOrDefault * 0.00001D / flrd.AverageGrossUnitLoad_.GetValueOrDefault
                    decRatio = Math.Round(decRatio, 2)
                    If Not flrd.ReferenceFlowLoadRatio_.HasValue Then
                        strTemp = String.Format("Reference ratio for test '{0}' system '{1}' cannot be blank.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0570", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    ElseIf flrd.ReferenceFlowLoadRatio_.GetValueOrDefault <> decRatio Then
                        strTemp = String.Format("Recalculated ratio {0} does not equal reported ratio {1} for test '{2}' system '{3}'.", decRatio, flrd.ReferenceFlowLoadRatio_.GetValueOrDefault, tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0571", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                Else
                    Dim decHeatRate As Decimal
                    ' The heat input is multiplied by 1000, divided by the load and rounded to a
                    ' whole number. A heat input of 2,500 with a load of 250 gives 10,000, which
                    ' ReferenceGrossHeatRate_ must equal.
                    decHeatRate = flrd.AverageHourlyHeatInputRate_.GetValueOrDefault * 1000 / flrd.AverageGrossUnitLoad_.GetValueOrDefault
                    decHeatRate = Math.Round(decHeatRate, 0)
                    If Not flrd.ReferenceGrossHeatRate_.HasValue Then
                        strTemp = String.Format("Reference ratio for test '{0}' system '{1}' cannot be blank.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0568", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    ElseIf flrd.ReferenceGrossHeatRate_.GetValueOrDefault <> decHeatRate Then
                        strTemp = String.Format("Recalculated ratio {0} does not equal reported ratio {1} for test '{2}' system '{3}'.", decHeatRate, flrd.ReferenceGrossHeatRate_.GetValueOrDefault, tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0569", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                End If

                'Calc Separate Reference Indicator
                If flrd.CalcSeparateReferenceIndicator <> XmlQACert.IndicatorType.Blank Then
                    'Individual
                    If Not UnitStackPipeIDFunctions.IsCommonStackID(tsdReference.USPID) Then
                        ' IsCommonStackID decides which rule applies. Non-common locations must
                        ' leave the indicator blank, while common stacks must fill it in.
                        strTemp = String.Format("The seperate calculation indicator for test '{0}' system '{1}' must be blank.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0567", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                Else
                    'Common
                    If UnitStackPipeIDFunctions.IsCommonStackID(tsdReference.USPID) Then
                        strTemp = String.Format("The seperate calculation indicator for test '{0}' system '{1}' cannot be blank for common stacks.", tsdReference.TestNumber, tsdReference.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0566", strTemp)
                        If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdReference.USPID, tsdReference.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                        bSuccess = False
                    End If
                End If
            End If

            Return bSuccess
        End Function

        '<param name="tsdAnalysis">Flow-to-Load Analysis being checked.</param>
        '<param name="tsdReference">Reference test which corresponds to reference test for this analysis test. </param>
        '<param name="errors">Returns in list (already initialized) a list of data integrity errors.  This list is not cleared automatically.</param> 
        '<returns>True if the test data is ok in all respects; false if any test data values are invalid.</returns>
        Private Function CheckAnalysisOneTest(mp As MonitoringPlan, tsdAnalysis As TestSummaryData, tsdReference As TestSummaryData, errors As List(Of SFTLConflicts)) As Boolean
            ' Validation runs in this order: item count and type, reference pairing, a recomputed
            ' pass or fail against the limit, consistency of level and basis with the reference,
            ' the summary header fields, and finally which detail fields must be blank or filled
            ' for the reported result code.
            Dim bSuccess As Boolean = True
            Dim strTemp As String
            Dim flcd As FlowToLoadCheckData = Nothing
            Dim flrd As FlowToLoadReferenceData = Nothing

            'Make sure Analysis is present, has exactly one test and one check
            If tsdAnalysis.Items.Count <> 1 Then
                ' When there is more than one item, the count is reported but the first item is
                ' still read and checked below.
                strTemp = String.Format("Stack Flow-to-Load Summary tests require one Flow-to-Load Analysis, test '{0}' has '{1}' checks.", tsdAnalysis.TestNumber, tsdAnalysis.Items.Count)
                MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0072", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If
            If tsdAnalysis.Items.Count > 0 Then flcd = TryCast(tsdAnalysis.Items(0), FlowToLoadCheckData)
            If flcd Is Nothing Then
                strTemp = String.Format("Stack Flow-to-Load analysis data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0073", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Make sure Reference is present, has exactly one test and one check
            If (tsdReference Is Nothing) OrElse (tsdReference.Items.Count = 0) Then
                ' Reference problems only raise messages and leave the result unchanged. However,
                ' with flrd Nothing, the limit, level and basis checks below are all skipped.
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0074", String.Format("Stack Flow-to-Load reference data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID))
            Else
                ' The first item is read even when more than one is present, and that count is
                ' reported only as a message.
                flrd = TryCast(tsdReference.Items(0), FlowToLoadReferenceData)
                If tsdReference.Items.Count <> 1 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0075", String.Format("Stack Flow-to-Load Summary tests require one Flow-to-Load Reference, test '{0}' has {1} references.", tsdReference.TestNumber, tsdReference.Items.Count))
                End If
                If flrd Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0076", String.Format("Stack Flow-to-Load reference data is unreadable for test '{0}' system '{1}'.", tsdReference.TestNumber, tsdReference.MonitoringSystemID))
                End If
            End If

            'Analyze absolute percent difference
            If (flrd IsNot Nothing) AndAlso (flcd IsNot Nothing) Then
                'Following based on the load level, the RATA alternative and the 2:1 load ratio in the given month
                Dim knRatio As Nullable(Of Decimal) = flcd.AvgAbsolutePercentDiff_
                ' The load record is looked up at the reference test's end time, and a missing end
                ' time becomes DateTime.MinValue for the lookup. Without a plan location or load
                ' record, the units stay novalue.
                Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(tsdReference.USPID)
                Dim mlData As MonitoringLoadData = Nothing
                If usp IsNot Nothing Then mlData = usp.FindMonitorLoad_(tsdReference.EndDateTime_.GetValueOrDefault)
                ' The load compared with the 60 and 500 cut-offs is the reference's average load,
                ' not a value from the analysis check.
                Dim knLoad As Nullable(Of Decimal) = flrd.AverageGrossUnitLoad_
                Dim enulmUnits As MaximumLoadUnitsOfMeasureCodeType = MaximumLoadUnitsOfMeasureCodeType.novalue
                If mlData IsNot Nothing Then enulmUnits = mlData.MaximumLoadUnitsOfMeasureCode
                Dim bUsingAdjusted As Boolean = False
                ' Only Indicator_1 counts as bias-adjusted; Blank or any other value uses the
                ' unadjusted limits.
                If flcd.BiasAdjustedIndicator = XmlQACert.IndicatorType.Indicator_1 Then bUsingAdjusted = True
                Dim knLimit As Nullable(Of Decimal) = Nothing
                ' The small-load limits apply below 60 MW or below 500 klb/hr. Any other unit
                ' code, including novalue when no monitoring load is found, gets the large
                ' limits. With no reference load there is no limit at all.
                If knLoad.HasValue Then
                    If ((enulmUnits = MaximumLoadUnitsOfMeasureCodeType.MW) AndAlso (knLoad.GetValueOrDefault < 60)) OrElse _
                       ((enulmUnits = MaximumLoadUnitsOfMeasureCodeType.KLBHR) AndAlso (knLoad.GetValueOrDefault < 500)) Then
                        ' Limits: small load 20 unadjusted and 15 bias-adjusted; otherwise 15
                        ' unadjusted and 10 bias-adjusted. For example, load 450 in klb/hr with
                        ' bias adjustment allows up to 15.
                        If Not bUsingAdjusted Then
                            knLimit = MCONST_UNADJUSTEDLIMIT_SMALL
                        Else
                            knLimit = MCONST_ADJUSTEDLIMIT_SMALL
                        End If
                    Else
                        If Not bUsingAdjusted Then
                            knLimit = MCONST_UNADJUSTEDLIMIT_LARGE
                        Else
                            knLimit = MCONST_ADJUSTEDLIMIT_LARGE
                        End If
                    End If
                End If

                'Determine whether result is correct
                If knRatio.HasValue Then
                    If knLimit.HasValue Then
                        ' At or below the limit the check must be reported as C07_CHECK_NA_3_RUN,
                        ' and above it as C03_FAILED. With the large unadjusted limit of 15, a
                        ' difference of 15.00 requires C07_CHECK_NA_3_RUN and 15.01 requires
                        ' C03_FAILED. A missing percent difference skips this comparison entirely.
                        If (knRatio.Value <= knLimit.Value) AndAlso (tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.C07_CHECK_NA_3_RUN) Then
                            strTemp = String.Format("Recalculated Stack Flow-to-Load result '{0}' for test '{1}' system '{2}' does not match test result '{3}'.", FirstEnumName(TestSummaryTestResultCodeType.C07_CHECK_NA_3_RUN), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID, FirstEnumName(tsdAnalysis.TestResultCode))
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0077", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        ElseIf (knRatio.Value > knLimit.Value) AndAlso tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.C03_FAILED Then
                            strTemp = String.Format("Recalculated Stack Flow-to-Load result '{0}' for test '{1}' system '{2}' does not match test result '{3}'.", FirstEnumName(TestSummaryTestResultCodeType.C03_FAILED), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID, FirstEnumName(tsdAnalysis.TestResultCode))
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0078", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    Else
                        ' With no reference load there is no limit. This case only raises a
                        ' message and does not affect the result.
                        strTemp = String.Format("Unable to determine Stack Flow-to-Load analysis limit for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                        MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0079", strTemp)
                    End If
                End If

                'Analyze that basis for analysis is consistent with the reference summary
                If FirstEnumName(flcd.OperatingLevelCode) <> FirstEnumName(flrd.OperatingLevelCode) Then
                    ' FindReferenceTestSummaryForAnalysis already requires equal level names, so
                    ' pairs it produces always pass this comparison.
                    strTemp = String.Format("Stack Flow-to-Load analysis and reference data operating level codes do not match, reference test '{0}' level '{1}', analysis test '{2}' level '{3}'.", tsdReference.TestNumber, FirstEnumName(flrd.OperatingLevelCode), tsdAnalysis.TestNumber, FirstEnumName(flcd.OperatingLevelCode))
                    MessageRaising.RaiseMessage(SeverityLevel.Failed, "BQAM-0080", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                End If
                ' The basis on the check decides which value the reference must carry: a
                ' flow-to-load ratio for C02_FLOW_TO_LOAD_RATIO, or a gross heat rate for
                ' C01_GROSS_HEAT_RATE.
                Select Case flcd.TestBasisCode
                    Case TestBasisCodeType.C02_FLOW_TO_LOAD_RATIO
                        If Not flrd.ReferenceFlowLoadRatio_.HasValue Then
                            strTemp = String.Format("Stack Flow-to-Load analysis for test '{0}' system '{1}' indicates a Flow-to-Load Ratio is required but no reference ratio is found.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0081", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    Case TestBasisCodeType.C01_GROSS_HEAT_RATE
                        If Not flrd.ReferenceGrossHeatRate_.HasValue Then
                            strTemp = String.Format("Stack Flow-to-Load analysis for test '{0}' system '{1}' indicates a Gross Heat Rate is required but no reference ratio is found.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0082", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Serious, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    Case Else
                        ' Any other basis, including Blank, is expected only with a C02_CHECK_NA
                        ' result. Otherwise it raises a message that does not affect the result.
                        If tsdAnalysis.TestResultCode <> TestSummaryTestResultCodeType.C02_CHECK_NA Then
                            strTemp = String.Format("Unable to determine Stack Flow-to-Load test basis for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0083", strTemp)
                        End If
                End Select

            End If

            'Test Number
            If tsdAnalysis.TestNumber = "" Then
                ' VB treats Nothing as equal to an empty string here, so a Nothing test number
                ' also counts as blank and as a failure.
                strTemp = String.Format("Test Number cannot be blank for system '{0}'.", tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0084", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Test Reason Code
            If (tsdAnalysis.TestReasonCode = TestReasonCodeType.Blank) Then
                strTemp = String.Format("Test Reason cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0086", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            ElseIf tsdAnalysis.TestReasonCode = TestReasonCodeType.C4_RECERTIFICATION OrElse tsdAnalysis.TestReasonCode = TestReasonCodeType.C6_RULE_MODIFICATION Then
                ' C4_RECERTIFICATION and C6_RULE_MODIFICATION are rejected as reasons for an
                ' analysis; any other non-blank reason passes.
                strTemp = String.Format("Test Reason '{0}' is not a valid reason for the Stack Flow-to-Load analysis test '{1}' system '{2}'.", FirstEnumName(tsdAnalysis.TestReasonCode), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0085", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Component/System ID
            If tsdAnalysis.ComponentID <> "" Then
                ' ComponentID is compared with an empty string using '=', which in VB also treats
                ' Nothing as blank.
                strTemp = String.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0087", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                bSuccess = False
            End If

            'Span Scale Code
            If tsdAnalysis.SpanScaleCode <> SpanScaleCodeType.Blank Then
                strTemp = String.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0088", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Description
            If tsdAnalysis.TestDescription <> "" Then
                strTemp = String.Format("Test description must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0089", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Test Result Code
            Select Case tsdAnalysis.TestResultCode
                ' A blank result code, or one the next case refuses, counts against the result.
                ' All other codes are judged by the detail checks at the end of the function.
                Case TestSummaryTestResultCodeType.Blank
                    strTemp = String.Format("Test reason must not be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0091", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
                ' Calibration, Diagnostic and Aborted are the result codes refused for this test
                ' type.
                Case TestSummaryTestResultCodeType.Calibration, TestSummaryTestResultCodeType.Diagnostic, TestSummaryTestResultCodeType.Aborted
                    strTemp = String.Format("Test reason '{0}' is not a valid Stack Flow-to-Load entry for test '{1}' system '{2}'.", FirstEnumName(tsdAnalysis.TestResultCode), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0090", strTemp)
                    If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                    bSuccess = False
            End Select

            'Begin Date
            If (tsdAnalysis.BeginDate <> "") OrElse (tsdAnalysis.BeginHour <> "") OrElse (tsdAnalysis.BeginMinute <> "") Then
                strTemp = String.Format("Begin Data/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0092", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'End Date
            If (tsdAnalysis.EndDate <> "") OrElse (tsdAnalysis.EndHour <> "") OrElse (tsdAnalysis.EndMinute <> "") Then
                strTemp = String.Format("End Data/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0093", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Grace Period Indicator
            If tsdAnalysis.GracePeriodIndicator <> XmlQACert.IndicatorType.Blank Then
                strTemp = String.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0094", strTemp)
                If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                'bSuccess ignored
            End If

            'Now test covariates
            '***************************************************************
            If flcd IsNot Nothing Then
                ' For C02_CHECK_NA and C04_RECALC_FS, the basis, bias indicator, percent
                ' difference and hours must all be empty. For C03_FAILED and C07_CHECK_NA_3_RUN,
                ' all four must be filled in. Other result codes skip this block, as does an
                ' unreadable check item.
                Select Case tsdAnalysis.TestResultCode
                    Case TestSummaryTestResultCodeType.C02_CHECK_NA, TestSummaryTestResultCodeType.C04_RECALC_FS
                        If flcd.TestBasisCode <> TestBasisCodeType.Blank Then
                            strTemp = String.Format("Test basis code cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0096", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If flcd.BiasAdjustedIndicator <> XmlQACert.IndicatorType.Blank Then
                            strTemp = String.Format("Bias Adjusted Indicator must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0097", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If flcd.AvgAbsolutePercentDiff_.HasValue Then
                            strTemp = String.Format("Average Absolute Percent Difference must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0098", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If flcd.NumberOfHours_.HasValue Then
                            strTemp = String.Format("Number of hours must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0099", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                    ' These are the two codes the limit comparison above can demand, so requiring
                    ' the percent difference here guarantees that comparison has a value to test.
                    Case TestSummaryTestResultCodeType.C03_FAILED, TestSummaryTestResultCodeType.C07_CHECK_NA_3_RUN
                        If flcd.TestBasisCode = TestBasisCodeType.Blank Then
                            strTemp = String.Format("Test basis code cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0100", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If flcd.BiasAdjustedIndicator = XmlQACert.IndicatorType.Blank Then
                            strTemp = String.Format("Bias Adjusted Indicator cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0101", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If Not flcd.AvgAbsolutePercentDiff_.HasValue Then
                            strTemp = String.Format("Average Absolute Percent Difference cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0102", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                        If Not flcd.NumberOfHours_.HasValue Then
                            strTemp = String.Format("Number of hours cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemID)
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0103", strTemp)
                            If errors IsNot Nothing Then errors.Add(New SFTLConflicts(SFTLConflicts.SFTLConflictSeverityEnum.Warning, tsdAnalysis.USPID, tsdAnalysis.MonitoringSystemID, SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes, strTemp))
                            bSuccess = False
                        End If
                End Select
            End If

            Return bSuccess
        End Function


        '<summary>Given a Flow to Load Reference test and a list of RATA tests, determine which 
        '         of the RATA tests is the one referenced by the Flow to Load Reference test</summary>
        '<param name="tsdReferenceTest">TestSummaryData of the Flow to Load Reference test</param>
        '<param name="tsdRATATests">List of RATA tests to search through for the corresponding RATA test</param>
        '<returns>TestSummaryData of the corresponding RATA test; can be Nothing if not found</returns>
        Private Function FindRATATestSummaryForReference(tsdReferenceTest As TestSummaryData, tsdRATATests As List(Of TestSummaryData)) As TestSummaryData
            Dim tsdBestFit As TestSummaryData = Nothing

            ' Non-reference tests, and references without a readable FlowToLoadReferenceData item,
            ' get no RATA test. CheckReferenceOneTest then reports the RATA data as unreadable.
            If (tsdReferenceTest.TestTypeCode <> TestTypeCodeType.C12_0_STACK_FLOW_TO_LOAD_REF) OrElse (tsdReferenceTest.Items.Count = 0) Then Return Nothing
            Dim refTest As FlowToLoadReferenceData = TryCast(tsdReferenceTest.Items(0), FlowToLoadReferenceData)
            If refTest Is Nothing Then Return Nothing

            'Go through all RATA tests to find match
            For Each rataTest In tsdRATATests
                ' Returns the first RATA test in list order that has the same USPID and system ID,
                ' is of type C22_0_RATA, and has a TestNumber equal to the reference's
                ' RATATestNumber; later matches are ignored.
                If (tsdReferenceTest.USPID = rataTest.USPID) AndAlso _
                   (tsdReferenceTest.MonitoringSystemID = rataTest.MonitoringSystemID) AndAlso _
                   (rataTest.TestTypeCode = TestTypeCodeType.C22_0_RATA) AndAlso _
                   (refTest.RATATestNumber = rataTest.TestNumber) Then
                    tsdBestFit = rataTest
                    Exit For
                End If
            Next
            Return tsdBestFit
        End Function


        '<summary>Given a Flow to Load Analysis test and a list of Flow to Load Reference tests, determine which 
        '         of the Reference tests ended latest before the end of the analysis quarter at the same operating level</summary>
        '<param name="tsdAnalysis">TestSummaryData of the Flow to Load Analysis test</param>
        '<param name="tsdReferences">List of Flow to Load Reference tests to search through</param>
        '<returns>TestSummaryData of the corresponding Reference test; can be Nothing if not found</returns>
        Private Function FindReferenceTestSummaryForAnalysis(tsdAnalysis As TestSummaryData, tsdReferences As List(Of TestSummaryData)) As TestSummaryData
            Dim stRataQuarter As DateTime = DateTime.MinValue
            Dim tsdBestFit As TestSummaryData = Nothing

            ' An analysis that is not of type C06, or that has no first quarter date, gets no
            ' reference.
            If (tsdAnalysis.TestTypeCode <> TestTypeCodeType.C06_STACK_FLOW_TO_LOAD_CHECK) OrElse (tsdAnalysis.FirstDateInQuarter_.HasValue = False) Then Return Nothing
            ' Candidates must end strictly before the value GetLastDateTimeInQuarter returns for
            ' the analysis quarter's first date.
            stRataQuarter = CalendarRoutines.GetLastDateTimeInQuarter(tsdAnalysis.FirstDateInQuarter_.Value)

            'Go through all reference tests to find match
            For Each rataTest In tsdReferences
                ' A candidate without EndDateTime_ compares as DateTime.MinValue. It therefore
                ' always passes the date test but loses to any dated candidate at the same level.
                If (tsdAnalysis.USPID = rataTest.USPID) AndAlso _
                   (tsdAnalysis.MonitoringSystemID = rataTest.MonitoringSystemID) AndAlso _
                   (rataTest.TestTypeCode = TestTypeCodeType.C12_0_STACK_FLOW_TO_LOAD_REF) AndAlso _
                   (rataTest.EndDateTime_.GetValueOrDefault < stRataQuarter) Then
                    Dim sftlAnalysis As FlowToLoadCheckData = Nothing
                    Dim sftlRef As FlowToLoadReferenceData = Nothing

                    ' The analysis item is re-read for each candidate. If it is missing or of
                    ' another type, no candidate can match and Nothing is returned.
                    If tsdAnalysis.Items.Count > 0 Then sftlAnalysis = TryCast(tsdAnalysis.Items(0), FlowToLoadCheckData)
                    If rataTest.Items.Count > 0 Then sftlRef = TryCast(rataTest.Items(0), FlowToLoadReferenceData)
                    If (sftlAnalysis IsNot Nothing) AndAlso (sftlRef IsNot Nothing) Then
                        If FirstEnumName(sftlAnalysis.OperatingLevelCode) = FirstEnumName(sftlRef.OperatingLevelCode) Then
                            If tsdBestFit IsNot Nothing Then
                                ' Keeps the candidate that ends latest. On equal end times, a
                                ' later candidate in the list replaces an earlier one, so with
                                ' candidates ending at T, T and an earlier S, the second T
                                ' candidate is chosen.
                                If rataTest.EndDateTime_.GetValueOrDefault < tsdBestFit.EndDateTime_.GetValueOrDefault Then Continue For
                            End If
                            tsdBestFit = rataTest
                        End If
                    End If
                End If
            Next
            Return tsdBestFit
        End Function

        ''' <summary>
        ''' Describes one reported problem with a flow-to-load test: its severity, the USPID and
        ''' system ID it concerns, a display flag, and the message text. Every instance created in
        ''' this module uses UserDisplay Yes, and the public fields stay writable by callers.
        ''' </summary>
        Public Class SFTLConflicts

            ''' <summary>
            ''' The severity is set separately at each call site and can differ from the
            ''' MessageRaising severity of the same problem; Info is never used in this module.
            ''' </summary>
            Public Enum SFTLConflictSeverityEnum
                Info
                Warning
                Serious
                Failed
            End Enum

            Public Enum SFTLConflictUserDisplayLevelEnum
                No
                Yes
                YesWithMsgBox
            End Enum

            Public Severity As SFTLConflictSeverityEnum
            Public USPID As String
            Public MID As String
            Public UserDisplay As SFTLConflictUserDisplayLevelEnum
            Public Description As String

            ''' <summary>
            ''' The private parameterless constructor keeps callers from creating a conflict without
            ''' values. Instances can be built only through the Friend five-argument constructor.
            ''' </summary>
            Private Sub New()
            End Sub
            Friend Sub New(lvl As SFTLConflictSeverityEnum, unit As String, system As String, display As SFTLConflictUserDisplayLevelEnum, dsc As String)
                Severity = lvl
                USPID = unit
                MID = system
                UserDisplay = display
                Description = dsc
            End Sub

        End Class

        ''' <summary>
        ''' Holds the USPID and system ID of a system that FindRequiredSFTLChecks marks as needing a
        ''' flow-to-load check; both fields default to empty strings.
        ''' </summary>
        Friend Class RequiredSFTLCheck
            Public USPID As String = ""
            Public MID As String = ""

            Private Sub New()
            End Sub
            Friend Sub New(strUSPID As String, strMID As String)
                USPID = strUSPID
                MID = strMID
            End Sub
        End Class

        ''' <summary>
        ''' A system needs a check when its unit, stack or pipe has at least
        ''' MCONST_OPHOURS_QAQUARTER operating hours in the raw data, and the system is a FLOW
        ''' system that is active within the period and is not BYP. An FSAV system needs a check
        ''' only when FindFlowMIDUsage reports a count above zero for its ID.
        ''' </summary>
        Private Function FindRequiredSFTLChecks(mp As MonitoringPlan, dpaRawData As DPADictionary) As List(Of RequiredSFTLCheck)
            Dim lstReturn = New List(Of RequiredSFTLCheck)
            Dim stStartOfQuarter, stEndOfQuarter As DateTime

            stStartOfQuarter = dpaRawData.FirstItem.BeginDate
            stEndOfQuarter = dpaRawData.FirstItem.EndDate

            'Find stacks with at least 168 operating hours...only they need flow-to-load
            For Each unit In mp.UnitsStacksPipes_()
                ' A Nothing hour count, returned when the time data cannot be read, exempts the
                ' whole location.
                Dim nlngOpHours As Nullable(Of Integer) = FindOperatingHours(mp, unit.ID_, dpaRawData)
                If (nlngOpHours.HasValue) AndAlso (nlngOpHours.Value >= MCONST_OPHOURS_QAQUARTER) Then
                    For Each sys In unit.MonitoringSystemData()
                        ' IsSystemActive judges activity over the whole period, using the first
                        ' raw item's begin and end dates.
                        If (sys.SystemTypeCode = SystemTypeCodeType.FLOW) AndAlso (sys.IsSystemActive(stStartOfQuarter, stEndOfQuarter) = True) AndAlso (sys.SystemDesignationCode <> SystemDesignationCodeType.BYP) Then
                            If sys.SystemDesignationCode <> SystemDesignationCodeType.FSAV Then
                                lstReturn.Add(New RequiredSFTLCheck(unit.ID_, sys.MonitoringSystemID))
                            Else
                                'Find which flow measurements are used
                                Dim dictUsage = FindFlowMIDUsage(mp, unit.ID_, dpaRawData)
                                ' The usage dictionary is rebuilt for each FSAV system of the
                                ' location. A count above zero means the ID was reported in at
                                ' least two hours whose monitor code is not down. A single such
                                ' hour gives 0 and no requirement, and a read failure that returns
                                ' Nothing also gives no requirement.
                                If (dictUsage IsNot Nothing) AndAlso dictUsage.ContainsKey(sys.MonitoringSystemID) AndAlso (dictUsage(sys.MonitoringSystemID) > 0) Then
                                    lstReturn.Add(New RequiredSFTLCheck(unit.ID_, sys.MonitoringSystemID))
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            Return lstReturn
        End Function

        '<summary>Find which flow measurement systems are referenced by a flow monitoring system and how many times referenced.  Will return each flow MID reference in dictionary and a count of formula references</summary>
        '<remarks>This function works by making a dicionary with the key being the system flow MID and the value being the number of times it is referenced in formulae.   The initial count is 0 for measurement references and is 1 for formula references.   If a formula references multiple flow measurements, it is possible for the formula reference to be greater than 1</remarks>
        '<param name="mp">MonitoringPlan to find used flow MIDs for</param>
        '<param name="strUSPID">USPID to find used flow MIDs for</param>
        '<param name="dpasRawData">DPADictionary containing raw BREEZE data</param>
        '<returns>Dictionary of flow MIDs and usage counts; Nothing if error occured</returns>
        Private Function FindFlowMIDUsage(mp As MonitoringPlan, strUSPID As String, dpaRawData As DPADictionary) As Dictionary(Of String, Integer)
            ' Builds usage counts from two hourly arrays for the location: flow values with their
            ' monitor codes, and flow system IDs. Both are looked up in dpaRawData by item names
            ' built from the ORIS code, the USPID and the parameter.
            Dim dictReturn As New Dictionary(Of String, Integer)
            Dim eVMCParam As BreezeHourlyParameterEnum
            Dim eMIDParam As BreezeHourlyParameterEnum
            Dim strVMCItem As String
            Dim strMIDItem As String
            Dim dpaVMC As DPANumeric(Of TermiteDecimalMC) = Nothing
            Dim dpaMIDs As DPA(Of String) = Nothing


            'Get DPAs
            '****************************************************************************************************
            eVMCParam = BreezeHourlyParameterEnum.Flow_VMC
            eMIDParam = BreezeHourlyParameterEnum.Flow_MID
            strVMCItem = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), strUSPID, eVMCParam, Nothing)
            strMIDItem = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), strUSPID, eMIDParam, Nothing)

            ' The declared-type check guards the TryCast. If the flow parameter is not declared as
            ' TermiteDecimalMC, only a message is raised here.
            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(eVMCParam) IsNot GetType(TermiteDecimalMC) Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0104", "Invalid Breeze data type specified for flow VMC data retrieval.")
            Else
                dpaVMC = TryCast(dpaRawData.ItemOrNothing(strVMCItem), DPANumeric(Of TermiteDecimalMC))
                If dpaVMC Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0105", "Unable to retrieve stack flow values, invalid type casting of raw data.")
                    Return Nothing
                End If
            End If
            ' A wrong declared type, or a system ID array that cannot be read, returns Nothing.
            ' FindRequiredSFTLChecks treats Nothing as no usage.
            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(eMIDParam) IsNot GetType(String) Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0106", "Invalid Breeze data type specified for flow MID data retrieval.")
                Return Nothing
            Else
                dpaMIDs = TryCast(dpaRawData.ItemOrNothing(strMIDItem), DPA(Of String))
                If dpaMIDs Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0107", "Unable to retrieve stack flow MID data, invalid type casting for parameter.")
                    Return Nothing
                End If
            End If

            'Find all the flow measurement references
            For intI = 0 To dpaVMC.Count - 1
                ' Both arrays are indexed by the same position, so they must cover the same hours
                ' in the same order, and the ID array must be at least as long as the flow array.
                Dim tdmcFlow As TermiteDecimalMC = dpaVMC.GetVMC_DecimalMC(intI)
                Dim strMID As String = dpaMIDs.GetValue(intI)

                ' Hours whose monitor code IsMonitorCodeDown reports as down are not counted, and
                ' neither are hours with an empty system ID.
                If Not MCFunctions.IsMonitorCodeDown(tdmcFlow.MC) Then
                    If strMID <> "" Then
                        If dictReturn.ContainsKey(strMID) Then
                            ' The first occurrence stores 0 and each later one adds 1, so the
                            ' stored value is the number of occurrences minus one. An ID found in
                            ' four counted hours ends at 3.
                            dictReturn(strMID) += 1
                        Else
                            dictReturn.Add(strMID, 0)
                        End If
                    End If
                End If
            Next

            Return dictReturn

        End Function

        ''' <summary>
        ''' Counts the hours with a positive operating-time value for the location. The result is a
        ''' count of hours, not a sum of time, so a value of 0.25 in an hour counts as a full hour.
        ''' </summary>
        Private Function FindOperatingHours(mp As MonitoringPlan, strUSPID As String, dpaRawData As DPADictionary) As Nullable(Of Integer)
            Dim eParam As BreezeHourlyParameterEnum
            Dim strItemName As String
            Dim dpaVMC As DPANumeric(Of TermiteDecimal) = Nothing

            'Get DPAs
            '****************************************************************************************************
            eParam = BreezeHourlyParameterEnum.Unit_Time
            strItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), strUSPID, eParam, Nothing)

            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(eParam) IsNot GetType(TermiteDecimal) Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0108", String.Format("Invalid Breeze data type specified for time data retrieval of USP '{0}'.", strUSPID))
            Else
                dpaVMC = TryCast(dpaRawData.ItemOrNothing(strItemName), DPANumeric(Of TermiteDecimal))
                If dpaVMC Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BQAM-0109", String.Format("Unable to retrieve operating time data for USP '{0}', invalid type casting of raw data.", strUSPID))
                    ' Returning Nothing lets callers tell unreadable time data apart from zero
                    ' operating hours.
                    Return Nothing
                End If
            End If

            'Count up the number of non-zero hours
            Dim lngReturn As Integer = 0
            For intI = 0 To dpaVMC.Count - 1
                ' Missing hourly values count as zero. The values 1, 0.25, 0 and missing give 2.
                If dpaVMC.GetValue(intI).GetValueOrDefault > 0 Then
                    lngReturn += 1
                End If
            Next

            Return lngReturn

        End Function

        ''' <summary>
        ''' Ceilings for the average absolute percent difference in CheckAnalysisOneTest, chosen by
        ''' load size and bias adjustment. A difference exactly equal to its ceiling still counts as
        ''' within it.
        ''' </summary>
        Private Const MCONST_UNADJUSTEDLIMIT_LARGE As Decimal = 15
        Private Const MCONST_UNADJUSTEDLIMIT_SMALL As Decimal = 20
        Private Const MCONST_ADJUSTEDLIMIT_LARGE As Decimal = 10
        Private Const MCONST_ADJUSTEDLIMIT_SMALL As Decimal = 15

    End Module
End Namespace
