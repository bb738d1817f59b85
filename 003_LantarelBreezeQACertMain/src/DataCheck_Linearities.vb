' Checks linearity test records against a monitoring plan and, when supplied, against hourly
' operating data and like-kind analyzer usage periods. CheckLinearities keeps the LINE tests whose
' component is one of the four emission types. For each, it runs CheckLinearityOneTest, which goes
' through the per-level, injection and protocol-gas checks, and then the online-status, like-kind,
' duplicate-ID and failed-result passes. CheckForMissingLinearities derives the required tests
' from hourly CID and span-scale usage built by FindCIDUsage and FindSpanUsage. Every problem is
' raised through MessageRaising and, when a list is passed, also appended as a LinearityConflicts
' entry. Check results are combined with a non-short-circuit And, so one failure does not stop
' later checks.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.QACertMain

    ''' <summary>
    ''' Stateless module: every function works only on its arguments and the constant below, so
    ''' calls may come in any order and share nothing between them.
    ''' </summary>
    Public Module DataCheck_Linearities

        ''' <summary>
        ''' Minimum number of hours a component must be the recorded CID on one span scale in the
        ''' raw data before FindRequiredLinearities lists a linearity as required for that scale.
        ''' The count is inclusive, so exactly 168 hours is enough.
        ''' </summary>
        Private Const MCONST_OPHOURS_LINEARITY As Integer = 168

        ''' <summary>
        ''' Performs a consistency check on a collection of Linearity data using the information recorded
        ''' either in the Monitoring Plan or from the raw operational data (hourly parameters).
        ''' </summary>
        ''' <param name="mpMonPlan">The current Monitoring Plan data.</param>
        ''' <param name="tsdLinTests">The collection of Linearity data to verify.</param>
        ''' <param name="errors">Optional.  Receives the error messages in a structured format.</param>
        ''' <param name="dpasRawData">Optional.  Comprises the operational and OPTime data used to
        ''' determine whether the Linearity test data was recorded when the monitor was on-line.</param>
        ''' <param name="LKUsageData">Optional.  The like-kind analyzer usage periods.</param>
        ''' <returns>True if the Linearities contain no conflicts, false if a conflict is discovered.</returns>
        ''' <remarks>Conflicts will result in Error messages.
        ''' <para>Conflicts in the Linearity data include, but are not limited to:</para><para>
        ''' - A component is referenced that is not listed in the Monitoring Plan or operating data</para><para>
        ''' - A component type is specified that is inconsistent with the Linearity test performed</para><para>
        ''' - A span scale was used that was determined to be out of range</para><para>
        ''' - A span scale is recorded which is not consistent with the operating data</para><para>
        ''' - Passing versus failing status is not consistent with the reference and measured gas concentrations</para><para>
        ''' - Missing or invalid injection or bottle data</para><para></para></remarks>
        Public Function CheckLinearities(mpMonPlan As MonitoringPlan, tsdLinTests As List(Of TestSummaryData),
                Optional errors As List(Of LinearityConflicts) = Nothing,
                Optional dpasRawData As DPADictionary = Nothing,
                Optional LKUsageData As List(Of ILKAnalyzerUsagePeriod) = Nothing) As Boolean

            ' Starts True and is only ever lowered. Checks that report only through MessageRaising
            ' and add no conflict, such as the duplicate dictionary entry, leave it unchanged.
            Dim blnResult As Boolean = True
            Dim strMsg As String = ""
            ' Maps each accepted test to its plan component, so the later passes need no second
            ' lookup. Only tests that passed the component and emission-type checks reach those
            ' passes.
            Dim dicTests As New Dictionary(Of TestSummaryData, ComponentData)

            ' The list is emptied on every call, including calls through the single-test overload.
            ' A caller that reuses one list across calls keeps only the last call's conflicts.
            If errors IsNot Nothing Then
                errors.Clear()
            End If

            ' Without a plan the function returns at once. The errors list has already been
            ' cleared but gets no entry, so the only trace is the Major message.
            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0001", "Cannot check Linearity data without supplying a Monitoring Plan.")
                Return False
            End If

            ' A Nothing list behaves like an empty one: the dictionary stays empty, every later
            ' loop is skipped and the result is True.
            If tsdLinTests IsNot Nothing Then
                For Each tsd As TestSummaryData In tsdLinTests
                    ' Tests of any other type produce only an Information message and neither add
                    ' a conflict nor lower the result.
                    If tsd.TestTypeCode = TestTypeCodeType.LINE Then
                        ' Both the unit/stack/pipe and the component inside it must be found. A
                        ' miss at either level falls to the Serious "Cannot find component" branch
                        ' below.
                        Dim usp As IUnitStackPipe = mpMonPlan.FindUnitStackPipe_(tsd.USPID)
                        Dim cd As ComponentData = Nothing
                        If usp IsNot Nothing Then
                            cd = usp.FindComponent_(tsd.ComponentID)
                        End If
                        If cd IsNot Nothing Then
                            ' A component outside CO2, NOX, O2 and SO2 is reported as a Warning
                            ' and left out of the dictionary, so none of the later passes examine
                            ' that test.
                            If IsEmissionComponent(cd) Then
                                If Not dicTests.ContainsKey(tsd) Then
                                    dicTests.Add(tsd, cd)
                                Else
                                    ' A repeat entry for the same key is only reported as a Major
                                    ' message. It adds no conflict and leaves blnResult as it is.
                                    MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0002", String.Format("Unable to add test '{0}' for component '{1}' to Linearity collection because of duplication of entries.", tsd.TestNumber, tsd.ComponentID))
                                End If
                            Else
                                strMsg = String.Format("Test '{0}' for component '{1}' is of type '{2}' and does not require a Linearity.", tsd.TestNumber, tsd.ComponentID, cd.ComponentTypeCode.ToString())
                                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0003", strMsg)
                                If errors IsNot Nothing Then
                                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                                End If
                                blnResult = False
                            End If
                        Else
                            strMsg = String.Format("Cannot find component '{0}' for Unit/Stack '{1}' in Monitoring Plan.", tsd.ComponentID, tsd.USPID)
                            MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0004", strMsg)
                            If errors IsNot Nothing Then
                                errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                            End If
                            blnResult = False
                        End If
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Information, "BQAM-0005", String.Format("Ignoring test type '{0}' of test '{1}' for Linearity checking.", FirstEnumName(tsd.TestTypeCode), tsd.TestNumber))
                    End If
                Next
            End If

            ' Content checks: span, gas summaries, recalculated results, protocol gases and
            ' blank-field rules. And is used instead of AndAlso so every test is checked even
            ' after an earlier one fails.
            For Each tsd As TestSummaryData In dicTests.Keys
                blnResult = blnResult And CheckLinearityOneTest(mpMonPlan, tsd, dicTests(tsd), errors)
            Next

            ' Online status needs the hourly CID and operating-time arrays, so this pass is
            ' skipped entirely when no raw data is given.
            If dpasRawData IsNot Nothing Then
                For Each tsd As TestSummaryData In dicTests.Keys
                    blnResult = blnResult And CheckOnlineStatus(mpMonPlan, tsd, dicTests(tsd), dpasRawData, errors)
                Next
            End If

            ' LKCIDReplacement returns a non-empty CID only when the test's end hour falls inside
            ' a usage period for its original component. The test is then reported as belonging to
            ' the like-kind component.
            If LKUsageData IsNot Nothing AndAlso LKUsageData.Count > 0 Then
                Dim strLKCID As String = Nothing
                For Each tsd As TestSummaryData In dicTests.Keys
                    strLKCID = LKCIDReplacement(tsd, LKUsageData)
                    If Not String.IsNullOrEmpty(strLKCID) Then
                        strMsg = String.Format("LK analyzer usage indicates Linearity Test ID '{0}' should be for component '{1}' instead of '{2}'.", tsd.TestNumber, strLKCID, tsd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0413", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                Next
            End If

            ' Finds repeated TestNumber values across every accepted test, whatever its unit or
            ' component, using a delimited string. Example: "A1", "B2", "A1" builds "|@|A1|@|"
            ' then "|@|A1|@|B2|@|", and the third test finds "|@|A1|@|", so it is flagged. The
            ' leading delimiter in the search stops "1" from matching inside "A1". Only the second
            ' and later occurrences are reported.
            Dim strTestIDs As String = "|@|"
            For Each tsd As TestSummaryData In dicTests.Keys
                Dim strTestID As String = tsd.TestNumber & "|@|"
                If strTestIDs.Contains("|@|" & strTestID) Then
                    strMsg = String.Format("Duplicate Linearity Test ID '{0}' found for component '{1}'.", tsd.TestNumber, tsd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0006", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                Else
                    strTestIDs &= strTestID
                End If
            Next

            For Each tsd As TestSummaryData In dicTests.Keys
                ' A FAILED result is not a data conflict, so the message is only Information. The
                ' conflict still gets the Failed severity and the YesWithMsgBox display level, and
                ' it lowers the result.
                If tsd.TestResultCode = TestSummaryTestResultCodeType.FAILED Then
                    strMsg = String.Format("Linearity test '{0}' component '{1}' failed to pass.", tsd.TestNumber, tsd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Information, "BQAM-0007", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Failed, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.YesWithMsgBox, strMsg))
                    End If
                    blnResult = False
                End If
            Next

            Return blnResult
        End Function

        ''' <summary>
        ''' Wraps one test in a list and delegates, so the same clearing, filtering and passes
        ''' apply. The errors list is still cleared first.
        ''' </summary>
        Public Function CheckLinearities(mpMonPlan As MonitoringPlan, tsdLinTest As TestSummaryData,
                Optional errors As List(Of LinearityConflicts) = Nothing,
                Optional dpasRawData As DPADictionary = Nothing,
                Optional LKUsageData As List(Of ILKAnalyzerUsagePeriod) = Nothing) As Boolean

            Dim lstTests As New List(Of TestSummaryData)
            lstTests.Add(tsdLinTest)
            Return CheckLinearities(mpMonPlan, lstTests, errors, dpasRawData, LKUsageData)
        End Function

        ''' <summary>
        ''' Needs both the plan and the raw data, and returns False with a Major message if either
        ''' is missing. Each RequiredLinearity from FindRequiredLinearities must be matched by a
        ''' LINE test for the same unit, component and span scale. That test must lie inside the
        ''' begin/end dates of the raw data's first item. Every unmatched requirement is reported as
        ''' Critical and as a Serious conflict.
        ''' </summary>
        Public Function CheckForMissingLinearities(mpMonPlan As MonitoringPlan, tsdLinTests As List(Of TestSummaryData),
                dpasRawData As DPADictionary, Optional errors As List(Of LinearityConflicts) = Nothing) As Boolean

            Dim blnResult As Boolean = True

            If errors IsNot Nothing Then
                errors.Clear()
            End If

            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0008", "Cannot check for missing Linearities without supplying a Monitoring Plan.")
                Return False
            End If

            If dpasRawData Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0009", "Cannot check for missing Linearities without supplying operational data.")
                Return False
            End If

            Dim lstRequired As List(Of RequiredLinearity) = FindRequiredLinearities(mpMonPlan, dpasRawData)
            ' The reporting window comes only from the first item in the dictionary. Tests are
            ' compared against that item's dates, not against each parameter's own range.
            Dim dtmBegin As DateTime = dpasRawData.FirstItem.BeginDate
            Dim dtmEnd As DateTime = dpasRawData.FirstItem.EndDate

            For Each req As RequiredLinearity In lstRequired
                Dim blnFound As Boolean = False
                For Each tsd As TestSummaryData In tsdLinTests
                    If tsd.TestTypeCode = TestTypeCodeType.LINE AndAlso tsd.USPID = req.USPID AndAlso tsd.ComponentID = req.CID AndAlso tsd.SpanScaleCode = req.Range Then
                        ' Missing test times become DateTime.MinValue. A test with no begin time
                        ' therefore fails the begin bound unless the window starts at MinValue. A
                        ' test with no end time always passes the end bound.
                        If tsd.BeginDateTime_.GetValueOrDefault() >= dtmBegin AndAlso tsd.EndDateTime_.GetValueOrDefault() <= dtmEnd Then
                            blnFound = True
                        End If
                    End If
                Next
                If Not blnFound Then
                    Dim strMsg As String = String.Format("Required Linearity test for component '{0}' range '{1}' not found.", req.CID, FirstEnumName(req.Range))
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Yes, "BQAM-0010", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, req.USPID, req.CID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                End If
            Next

            Return blnResult
        End Function

        ''' <summary>
        ''' Runs every content check for one accepted test and ANDs the results. In order: span
        ''' lookup, gas-summary count, each of the LOW, MID and HIGH summaries, a recalculation of
        ''' the test-level summary, protocol gases, then fields that must be filled or blank. All
        ''' checks run even after a failure, so one call can add several conflicts.
        ''' </summary>
        Private Function CheckLinearityOneTest(mp As MonitoringPlan, tsd As TestSummaryData, cd As ComponentData, errors As List(Of LinearityConflicts)) As Boolean
            Dim blnResult As Boolean = True
            Dim strMsg As String
            ' Defaults meaning "no span found". FindSpanValues overwrites both through ByRef, and
            ' codeSpan stays Item when no plan span row matches.
            Dim decSpan As Decimal? = Nothing
            Dim codeSpan As XmlQACert.SpanScaleCodeType = XmlQACert.SpanScaleCodeType.Item

            FindSpanValues(mp, tsd, cd, codeSpan, decSpan)
            ' Without a span the test is still checked. CheckInjectionEntries then skips only the
            ' reference-range test, because its limits depend on the span.
            If Not decSpan.HasValue Then
                strMsg = String.Format("Unable to determine instrument span for component '{0}' of Unit/Stack '{1}' during '{2}'.", tsd.ComponentID, tsd.USPID, tsd.BeginDateTime_)
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0011", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Checked apart from the per-level lookups below. A test with four summaries that
            ' still includes LOW, MID and HIGH fails here but passes the level checks.
            If tsd.Items.Count <> 3 Then
                strMsg = String.Format("Linearities require one gas summary for each of three levels, test '{0}' has '{1}' gas summaries.", tsd.TestNumber, tsd.Items.Count)
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0012", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Each level is fetched on its own. A missing level adds a Serious conflict, while a
            ' present one goes through CheckSummaryOneLevel with the same span.
            Dim lsd As LinearitySummaryData = tsd.GetLinearityGasSummary_(GasLevelCodeType.LOW)
            If lsd IsNot Nothing Then
                blnResult = blnResult And CheckSummaryOneLevel(tsd, cd, lsd, GasLevelCodeType.LOW, decSpan, errors)
            Else
                strMsg = String.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.LOW.ToString(), tsd.TestNumber)
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0013", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            lsd = tsd.GetLinearityGasSummary_(GasLevelCodeType.MID)
            If lsd IsNot Nothing Then
                blnResult = blnResult And CheckSummaryOneLevel(tsd, cd, lsd, GasLevelCodeType.MID, decSpan, errors)
            Else
                strMsg = String.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.MID.ToString(), tsd.TestNumber)
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0014", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            lsd = tsd.GetLinearityGasSummary_(GasLevelCodeType.HIGH)
            If lsd IsNot Nothing Then
                blnResult = blnResult And CheckSummaryOneLevel(tsd, cd, lsd, GasLevelCodeType.HIGH, decSpan, errors)
            Else
                strMsg = String.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.HIGH.ToString(), tsd.TestNumber)
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0015", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Recomputes the test-level summary from the gas summaries and compares it with what
            ' the test reports: begin and end against the minimum and maximum times, and the span
            ' scale against the one found in the plan. Empty times read as MinValue on both sides,
            ' so a value missing on both sides counts as a match.
            Dim summary As LinearityFunctions.LinearityTestSummarySummaryResult = LinearityFunctions.CalculateTestSummarySummary(cd.ComponentTypeCode, tsd.Items)
            Dim blnMismatch As Boolean = False
            blnMismatch = tsd.BeginDateTime_.GetValueOrDefault() <> summary.MinimumTime.GetValueOrDefault()
            blnMismatch = blnMismatch OrElse tsd.EndDateTime_.GetValueOrDefault() <> summary.MaximumTime.GetValueOrDefault()
            ' codeSpan is Item when no plan row matched. A test reporting H or L then also
            ' mismatches here, on top of the span error above.
            blnMismatch = blnMismatch OrElse Not (tsd.SpanScaleCode = codeSpan)
            ' An ABORTED test keeps its reported result, so only aborted tests skip the result
            ' comparison.
            If tsd.TestResultCode <> TestSummaryTestResultCodeType.ABORTED Then
                blnMismatch = blnMismatch OrElse Not (tsd.TestResultCode = summary.Result)
            End If
            If blnMismatch Then
                strMsg = String.Format("Recalculated Linearity summary results for test '{0}' component '{1}' do not match.  Begin Time: {2}/{3}, End Time: {4}/{5}, Span Code: {6}/{7}, Results: {8}/{9}.",
                                       tsd.TestNumber, tsd.ComponentID,
                                       tsd.BeginDateTime_.GetValueOrDefault(), summary.MinimumTime.GetValueOrDefault(),
                                       tsd.EndDateTime_.GetValueOrDefault(), summary.MaximumTime.GetValueOrDefault(),
                                       FirstEnumName(tsd.SpanScaleCode), FirstEnumName(codeSpan),
                                       FirstEnumName(tsd.TestResultCode), summary.Result.ToString())
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0016", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Bottle data comes from the test's own ProtocolGasData list, which is checked per
            ' bottle and per gas level.
            blnResult = blnResult And CheckProtocolGasses(tsd, cd, tsd.ProtocolGasData, errors)

            ' Visual Basic's = and <> treat a Nothing string as equal to "". So in this check and
            ' the blank-field checks below, Nothing and empty both count as blank.
            If tsd.TestNumber = "" Then
                strMsg = String.Format("Test Number cannot be blank for component '{0}'.", tsd.ComponentID)
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0017", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' The Item member of TestReasonCodeType is treated as an unset reason code.
            If tsd.TestReasonCode = TestReasonCodeType.Item Then
                strMsg = String.Format("Test reason code cannot be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID)
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0018", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            If tsd.MonitoringSystemID <> "" Then
                strMsg = String.Format("Monitoring system ID must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID)
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0019", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            If tsd.TestDescription <> "" Then
                strMsg = String.Format("Test description must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID)
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0019", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' One conflict covers both fields: it fires if either Year or Quarter is non-blank.
            If tsd.Year <> "" OrElse tsd.Quarter <> "" Then
                strMsg = String.Format("Year/quarter must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID)
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0020", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            Return blnResult
        End Function

        ''' <summary>
        ''' Checks one gas level. It validates the raw injections, recalculates the reference and
        ''' measured means and the error through LinearityFunctions, and formats them. The formatted
        ''' strings must match the level's reported strings exactly, and any difference in the four
        ''' values produces a single Warning that lists each reported/recalculated pair.
        ''' </summary>
        Private Function CheckSummaryOneLevel(tsd As TestSummaryData, cd As ComponentData, lsd As LinearitySummaryData, lvl As GasLevelCodeType,
                decSpan As Decimal?, errors As List(Of LinearityConflicts)) As Boolean
            Dim strMsg As String = ""
            Dim blnResult As Boolean = True

            blnResult = blnResult And CheckInjectionEntries(tsd, lsd, lvl, decSpan, errors)

            Dim injSummary As LinearityFunctions.LinearityInjectionSummaryResult = LinearityFunctions.CalculateInjectionSummary(lsd.LinearityInjectionData)
            Dim injErrors As LinearityFunctions.LinearityInjectionErrorResult = LinearityFunctions.CalculateInjectionErrors(cd.ComponentTypeCode, injSummary.ReferenceMean, injSummary.MeasuredMean)

            ' The first branch needs both means missing. If only the reference mean is missing,
            ' GetValueOrDefault yields 0 and the zero-reference branch fires instead. Example:
            ' reference missing and measured 10 gives BQAM-0022, not BQAM-0021.
            If Not injSummary.ReferenceMean.HasValue AndAlso Not injSummary.MeasuredMean.HasValue Then
                strMsg = String.Format("The reference and/or measured means cannot be determined for Linearity test '{0}' component '{1}' level '{2}'.", tsd.TestNumber, tsd.ComponentID, lvl.ToString())
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0021", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            ElseIf injSummary.ReferenceMean.GetValueOrDefault() = 0D Then
                strMsg = String.Format("The reference mean cannot be zero for a Linearity test, test '{0}' component '{1}' level '{2}'.", tsd.TestNumber, tsd.ComponentID, lvl.ToString())
                MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0022", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Expected strings start empty, so a mean or error that cannot be recalculated matches
            ' only a blank or Nothing reported value. apsInd defaults to Item0.
            Dim strRefMean As String = ""
            Dim strMeasMean As String = ""
            Dim strError As String = ""
            Dim apsInd As IndicatorType = IndicatorType.Item0

            ' Means use three decimals in the current culture. Example: 25.4 formats as "25.400",
            ' so a reported "25.4" counts as a mismatch.
            If injSummary.ReferenceMean.HasValue Then
                strRefMean = String.Format("{0:F3}", injSummary.ReferenceMean.Value)
            End If
            If injSummary.MeasuredMean.HasValue Then
                strMeasMean = String.Format("{0:F3}", injSummary.MeasuredMean.Value)
            End If
            ' The error normally uses one decimal, for example 2.36 formats as "2.4". The branch
            ' below may reformat it.
            If injErrors.ReportedError.HasValue Then
                strError = String.Format("{0:F1}", injErrors.ReportedError.Value)
            End If
            ' When the recalculated error fails PassesLE but satisfies PassesAPS, the expected APS
            ' indicator becomes Item1. For NOX and SO2 the error is then formatted with no
            ' decimals, so 4.7 is expected as "5".
            If Not injErrors.PassesLE AndAlso injErrors.PassesAPS Then
                apsInd = IndicatorType.Item1
                If injErrors.ReportedError.HasValue Then
                    If cd.ComponentTypeCode = ComponentTypeCodeType.NOX OrElse cd.ComponentTypeCode = ComponentTypeCodeType.SO2 Then
                        strError = String.Format("{0:F0}", injErrors.ReportedError.Value)
                    End If
                End If
            End If

            ' A difference in any one of the four values triggers the Warning, and it counts as
            ' one conflict per level whichever values differ.
            If strRefMean <> lsd.MeanReferenceValue OrElse strMeasMean <> lsd.MeanMeasuredValue OrElse strError <> lsd.PercentError OrElse Not (apsInd = lsd.APSIndicator) Then
                strMsg = String.Format("Recalculated Linearity test results for test '{0}' component '{1}' level '{2}' do not match.  Measured: {3}/{4}, Reference: {5}/{6}, Error: {7}/{8}, APS: {9}/{10}.",
                                       tsd.TestNumber, tsd.ComponentID, lvl.ToString(),
                                       lsd.MeanMeasuredValue, strMeasMean,
                                       lsd.MeanReferenceValue, strRefMean,
                                       lsd.PercentError, strError,
                                       FirstEnumName(lsd.APSIndicator), FirstEnumName(apsInd))
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0023", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            Return blnResult
        End Function

        ''' <summary>
        ''' Checks the raw injections of one gas level. The level must have exactly three. Each
        ''' injection needs a time, a measured value and a reference value. When the span is known,
        ''' each reference must also lie in the level's concentration band from
        ''' FindValidConcentrationRanges.
        ''' </summary>
        Private Function CheckInjectionEntries(tsd As TestSummaryData, lsd As LinearitySummaryData, lvl As GasLevelCodeType,
                decSpan As Decimal?, errors As List(Of LinearityConflicts)) As Boolean
            Dim strMsg As String = ""
            Dim blnResult As Boolean = True
            ' Limits stay 0 when there is no span. They are then never read, because the range
            ' test below also requires decSpan.HasValue.
            Dim decLowLimit As Decimal = 0D
            Dim decHighLimit As Decimal = 0D

            If decSpan.HasValue Then
                FindValidConcentrationRanges(decSpan.Value, lvl, decLowLimit, decHighLimit)
            End If

            ' A wrong count is reported once, but every injection present is still checked
            ' individually.
            If lsd.LinearityInjectionData.Count <> 3 Then
                strMsg = String.Format("Three gas injections are required at each gas level, test '{0}' has '{1}' injections for the '{2}' gas.", tsd.TestNumber, lsd.LinearityInjectionData.Count, lvl.ToString())
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0024", strMsg)
                If errors IsNot Nothing Then
                    errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                End If
                blnResult = False
            End If

            ' Each missing field on each injection gets its own conflict. Three injections all
            ' missing a time give three BQAM-0025 conflicts.
            For Each inj As LinearityInjectionData In lsd.LinearityInjectionData
                If Not inj.InjectionDateTime_.HasValue Then
                    strMsg = String.Format("Missing injection time for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0025", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                End If

                If Not inj.MeasuredValue_.HasValue Then
                    strMsg = String.Format("Missing injection response for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0026", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                End If

                If Not inj.ReferenceValue_.HasValue Then
                    strMsg = String.Format("Missing injection reference for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0027", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                ElseIf decSpan.HasValue Then
                    ' Both bounds are inclusive. Example: span 100 at MID gives 50 to 60, so 50
                    ' and 60 pass and 60.1 is out of range. A missing reference takes the branch
                    ' above, so it is never range-tested.
                    If inj.ReferenceValue_.Value < decLowLimit OrElse inj.ReferenceValue_.Value > decHighLimit Then
                        strMsg = String.Format("Injection reference for '{0}' Linearity test '{1}' component '{2}' of {3} is out of range, expected value is between {4} and {5}.",
                                               lvl.ToString(), tsd.TestNumber, tsd.ComponentID, inj.ReferenceValue_, decLowLimit, decHighLimit)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0028", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                End If
            Next

            Return blnResult
        End Function

        ''' <summary>
        ''' Counts bottles per gas level and validates each one through CheckProtocolOneGas. Nothing
        ''' entries are skipped and not counted.
        ''' </summary>
        Private Function CheckProtocolGasses(tsd As TestSummaryData, cd As ComponentData, pgs As List(Of ProtocolGasData), errors As List(Of LinearityConflicts)) As Boolean
            Dim strMsg As String = ""
            Dim blnResult As Boolean = True
            Dim dicLevels As New Dictionary(Of GasLevelCodeType, Integer)

            If pgs IsNot Nothing Then
                For Each pg As ProtocolGasData In pgs
                    If pg IsNot Nothing Then
                        If Not dicLevels.ContainsKey(pg.GasLevelCode) Then
                            dicLevels.Add(pg.GasLevelCode, 1)
                        Else
                            dicLevels(pg.GasLevelCode) += 1
                        End If
                        blnResult = blnResult And CheckProtocolOneGas(tsd, cd, pg, errors)
                    End If
                Next
            End If

            ' Every value defined in GasLevelCodeType needs at least one bottle and at most three.
            ' Example: two LOW, one MID and four HIGH passes LOW and MID but flags HIGH with
            ' BQAM-0417. No HIGH bottle at all gives BQAM-0416 instead.
            For Each gasLevel As GasLevelCodeType In [Enum].GetValues(GetType(GasLevelCodeType))
                If Not dicLevels.ContainsKey(gasLevel) Then
                    strMsg = String.Format("Linearity test '{0}' for component '{1}' is missing protocol gas data for level '{2}'.", tsd.TestNumber, tsd.ComponentID, gasLevel.ToString())
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0416", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                ElseIf dicLevels(gasLevel) > 3 Then
                    strMsg = String.Format("Linearity test '{0}' for component '{1}' has too many gas bottles for level '{2}'.", tsd.TestNumber, tsd.ComponentID, gasLevel.ToString())
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0417", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                End If
            Next

            Return blnResult
        End Function

        ''' <summary>
        ''' Validates one bottle against several rules, and a failure in one does not stop the rest.
        ''' The rules are: the gas code must parse; the cylinder fields depend on the gas type; the
        ''' expiration date must not precede the test day; the gas must contain the component's own
        ''' species.
        ''' </summary>
        Private Function CheckProtocolOneGas(tsd As TestSummaryData, cd As ComponentData, pg As ProtocolGasData, errors As List(Of LinearityConflicts)) As Boolean
            Dim blnResult As Boolean = True
            Dim strMsg As String = ""

            If pg IsNot Nothing Then
                Dim strGasCode As String = pg.GasTypeCode
                ' Each parse error gets its own Critical BQAM-0588 message after one BQAM-0587
                ' header. Only one conflict is added, with display level No, and the other rules
                ' still run against the same code.
                Dim lstGasErrors As List(Of String) = GasTypeCodeUtilities.FindGasTypeCodeErrors(strGasCode)
                If lstGasErrors IsNot Nothing AndAlso lstGasErrors.Count > 0 Then
                    blnResult = False
                    strMsg = String.Format("Errors found parsing Gas Code '{0}', test '{1}' component '{2}'.", strGasCode, tsd.TestNumber, cd.ComponentID)
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0587", strMsg)
                    For Each strGasError As String In lstGasErrors
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0588", strGasError)
                    Next
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.No, strMsg))
                    End If
                End If

                ' The gas code is compared as a whole string with the enum member name. An AIR
                ' bottle must have no cylinder ID, vendor ID or expiration date, and any one of
                ' them present fails.
                If strGasCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR.ToString() Then
                    If Not String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse Not String.IsNullOrEmpty(pg.VendorIdentifier) OrElse Not String.IsNullOrEmpty(pg.ExpirationDate) Then
                        strMsg = String.Format("'{0}' gas types cannot have cylinder information, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0418", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                ElseIf strGasCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM.ToString() OrElse
                       strGasCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM.ToString() OrElse
                       strGasCode = "CRM" OrElse
                       strGasCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM.ToString() OrElse
                       strGasCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM.ToString() Then
                    ' For this group of gas types the vendor ID must be blank, while the cylinder
                    ' ID and expiration date are both required. Each rule adds its own conflict.
                    If Not String.IsNullOrEmpty(pg.VendorIdentifier) Then
                        strMsg = String.Format("'{0}' gas types cannot have cylinder vendor ID, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0419", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                    If String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse String.IsNullOrEmpty(pg.ExpirationDate) Then
                        strMsg = String.Format("'{0}' gas types cannot have blank cylinder ID or expiration date, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0585", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                Else
                    ' Any other gas type needs all three cylinder fields, each within its length
                    ' limit. Example: a nine-character vendor ID fails the 8-character limit, and
                    ' a 26-character cylinder ID fails the 25-character limit.
                    If String.IsNullOrEmpty(pg.VendorIdentifier) OrElse String.IsNullOrEmpty(pg.CylinderIdentifier) OrElse String.IsNullOrEmpty(pg.ExpirationDate) Then
                        strMsg = String.Format("'{0}' gas types cannot have blank cylinder information, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0420", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                    If Not String.IsNullOrEmpty(pg.VendorIdentifier) AndAlso pg.VendorIdentifier.Length > 8 Then
                        strMsg = String.Format("Vendor ID {0} exceeds 8 characters, test '{1}' component '{2}.", pg.VendorIdentifier, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0421", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                    If Not String.IsNullOrEmpty(pg.CylinderIdentifier) AndAlso pg.CylinderIdentifier.Length > 25 Then
                        strMsg = String.Format("Cylinder ID {0} exceeds 25 characters, test '{1}' component '{2}.", pg.CylinderIdentifier, tsd.TestNumber, cd.ComponentID)
                        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0422", strMsg)
                        If errors IsNot Nothing Then
                            errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                        End If
                        blnResult = False
                    End If
                End If

                Dim dtmExpiration As DateTime
                ' The expiration is parsed with DateTime.TryParse in the current culture. A blank
                ' or unparseable date skips this rule without a message. The test's calendar day
                ' is compared, so a test on the expiration day itself passes: a test at 14:00 on
                ' day D against an expiration of D gives D > D, which is False.
                If DateTime.TryParse(pg.ExpirationDate, dtmExpiration) Then
                    If tsd.BeginDateTime_.HasValue Then
                        If tsd.BeginDateTime_.Value.Date > dtmExpiration Then
                            strMsg = String.Format("Cylinder ID {0} has expired, test '{1}' component '{2}.", pg.CylinderIdentifier, tsd.TestNumber, cd.ComponentID)
                            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0423", strMsg)
                            If errors IsNot Nothing Then
                                errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                            End If
                            blnResult = False
                        End If
                    End If
                End If

                ' Defaults to a match, so only O2, CO2, NOX and SO2 components are checked. Those
                ' are the only types CheckLinearities passes in.
                Dim blnGasMatches As Boolean = True
                Select Case cd.ComponentTypeCode
                    Case ComponentTypeCodeType.O2
                        blnGasMatches = GasTypeCodeUtilities.GasCodeContainsO2(strGasCode)
                    Case ComponentTypeCodeType.CO2
                        blnGasMatches = GasTypeCodeUtilities.GasCodeContainsCO2(strGasCode)
                    Case ComponentTypeCodeType.NOX
                        blnGasMatches = GasTypeCodeUtilities.GasCodeContainsNX(strGasCode)
                    Case ComponentTypeCodeType.SO2
                        blnGasMatches = GasTypeCodeUtilities.GasCodeContainsSO2(strGasCode)
                End Select
                If Not blnGasMatches Then
                    strMsg = String.Format("Gas Code '{0}' is inconsistent with a {1} component for test '{2}'.", strGasCode, cd.ComponentTypeCode.ToString(), tsd.TestNumber)
                    MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0589", strMsg)
                    If errors IsNot Nothing Then
                        errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strMsg))
                    End If
                    blnResult = False
                End If
            End If

            Return blnResult
        End Function

        ''' <summary>
        ''' Decides whether the monitor was online at the test's begin hour. It reads the hourly CID
        ''' and Unit_Time arrays for the unit at that hour. The test is online when operating time
        ''' is non-zero and the recorded CID is the test's component, or another component of the
        ''' same type that the plan lists as in use then. Lookup problems return False with a Major
        ''' message but add no conflict, while an offline result adds an Offline conflict.
        ''' </summary>
        Private Function CheckOnlineStatus(mp As MonitoringPlan, tsd As TestSummaryData, cd As ComponentData, rawdata As DPADictionary, errors As List(Of LinearityConflicts)) As Boolean
            Dim blnResult As Boolean = True
            Dim cidParam As BreezeHourlyParameterEnum

            ' Callers pass only CO2, NOX, O2 and SO2 components, so CheckLinearities never reaches
            ' the Unknown case.
            Select Case cd.ComponentTypeCode
                Case ComponentTypeCodeType.NOX
                    cidParam = BreezeHourlyParameterEnum.NOxppm_CID
                Case ComponentTypeCodeType.O2
                    If cd.BasisCode = BasisCodeType.W Then
                        cidParam = BreezeHourlyParameterEnum.O2Wet_CID
                    Else
                        cidParam = BreezeHourlyParameterEnum.O2Dry_CID
                    End If
                Case ComponentTypeCodeType.SO2
                    cidParam = BreezeHourlyParameterEnum.SO2ppm_CID
                Case ComponentTypeCodeType.CO2
                    cidParam = BreezeHourlyParameterEnum.CO2_CID
                Case Else
                    cidParam = BreezeHourlyParameterEnum.Unknown
            End Select

            Dim opTimeParam As BreezeHourlyParameterEnum = BreezeHourlyParameterEnum.Unit_Time
            ' Item names are built from the plan's ORIS code, the unit/stack/pipe ID and the
            ' parameter. The raw-data keys must follow the same scheme or both lookups below
            ' return Nothing.
            Dim strCIDItem As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), tsd.USPID, cidParam, Nothing)
            Dim typCID As Type = HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(cidParam)
            Dim strOpTimeItem As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), tsd.USPID, opTimeParam, Nothing)

            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(opTimeParam) IsNot GetType(TermiteDecimal) AndAlso typCID Is GetType(String) Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0029", String.Format("Unable to determine CID operating usage for test '{0}' component '{1}', invalid Breeze data types specified for OpTimes and CIDs.", tsd.TestNumber, tsd.ComponentID))
                Return False
            End If

            ' TryCast returns Nothing both when the item is absent and when it has another type,
            ' so either case reaches BQAM-0030.
            Dim dpaCID As DPA(Of String) = TryCast(rawdata.ItemOrNothing(strCIDItem), DPA(Of String))
            Dim dpaOpTime As DPANumeric(Of TermiteDecimal) = TryCast(rawdata.ItemOrNothing(strOpTimeItem), DPANumeric(Of TermiteDecimal))
            If dpaCID Is Nothing OrElse dpaOpTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0030", String.Format("Unable to determine CID operating usage for test '{0}' component '{1}', invalid type casting for OpTimes and CIDs.", tsd.TestNumber, tsd.ComponentID))
                Return False
            End If

            If tsd.BeginDateTime_.HasValue Then
                ' The begin hour must lie inside both arrays' date ranges, with inclusive bounds.
                ' Otherwise the online status cannot be judged, which lowers the result with only
                ' a Major message.
                If tsd.BeginDateTime_.Value >= dpaCID.BeginDate AndAlso tsd.BeginDateTime_.Value <= dpaCID.EndDate AndAlso
                   tsd.BeginDateTime_.Value >= dpaOpTime.BeginDate AndAlso tsd.BeginDateTime_.Value <= dpaOpTime.EndDate Then
                    Dim decOpTime As Decimal? = CType(dpaOpTime.GetValue(tsd.BeginDateTime_.Value), Decimal?)
                    Dim strCID As String = dpaCID.GetValue(tsd.BeginDateTime_.Value)
                    ' A missing operating time counts as 0, that is not operating. Example:
                    ' operating time 0 with a matching CID is offline, because an equal CID skips
                    ' the in-use search below. Operating time 1 with CID "B" for a test on "A" is
                    ' online only if the plan lists "B" among the same-type components in use at
                    ' that hour.
                    If Not (decOpTime.GetValueOrDefault(0D) <> 0D AndAlso strCID = tsd.ComponentID) Then
                        Dim blnOffline As Boolean = True
                        If strCID <> tsd.ComponentID Then
                            Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(tsd.USPID)
                            Dim arrInUse As ComponentData() = Nothing
                            If usp IsNot Nothing Then
                                arrInUse = usp.FindComponentsInUse_(tsd.BeginDateTime_.Value, cd.ComponentTypeCode)
                            End If
                            If arrInUse IsNot Nothing Then
                                For Each cdInUse As ComponentData In arrInUse
                                    If strCID = cdInUse.ComponentID AndAlso decOpTime.GetValueOrDefault(0D) <> 0D Then
                                        blnOffline = False
                                    End If
                                Next
                            End If
                        End If
                        ' The conflict uses the Offline severity so callers can tell these apart
                        ' from data errors. The message itself is Critical.
                        If blnOffline Then
                            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0031", String.Format("Offline Linearity test ran for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID))
                            If errors IsNot Nothing Then
                                errors.Add(New LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Offline, tsd.USPID, tsd.ComponentID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, String.Format("Offline Linearity test ran for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID)))
                            End If
                            blnResult = False
                        End If
                    End If
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0032", String.Format("Unable to determine CID operating usage for test '{0}' component '{1}', data supplied does not contain Linearity test time {2}:  Operating Times: {3}-{4}  CID Times: {5}-{6}.",
                                                tsd.TestNumber, tsd.ComponentID, tsd.BeginDateTime_.GetValueOrDefault(),
                                                dpaOpTime.BeginDate, dpaOpTime.EndDate, dpaCID.BeginDate, dpaCID.EndDate))
                    blnResult = False
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0033", String.Format("Unable to determine CID operating usage for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentID))
                blnResult = False
            End If

            Return blnResult
        End Function

        ''' <summary>
        ''' Gate used by both CheckLinearities and FindRequiredLinearities: only these four
        ''' component types take part in linearity checks.
        ''' </summary>
        Private Function IsEmissionComponent(cd As ComponentData) As Boolean
            Select Case cd.ComponentTypeCode
                Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.NOX, ComponentTypeCodeType.O2, ComponentTypeCodeType.SO2
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Finds the plan span that applies to the test. The outputs are reset first. The test's
        ''' begin hour, span scale and component type then select a span row from the UnitData of
        ''' the matching location. A first pass requires a matching component type; a second pass
        ''' drops that condition. The first matching row sets both outputs and ends the search, and
        ''' when nothing matches the outputs keep Nothing and Item.
        ''' </summary>
        Private Sub FindSpanValues(mp As MonitoringPlan, tsd As TestSummaryData, cd As ComponentData,
                ByRef codeSpan As XmlQACert.SpanScaleCodeType, ByRef decSpan As Decimal?)
            codeSpan = XmlQACert.SpanScaleCodeType.Item
            decSpan = Nothing

            Dim dtmTest As DateTime
            Dim mpScale As XmlQACert.SpanScaleCodeType
            Dim spanCompType As SpanComponentTypeCodeType

            ' Without a begin time no row can match, and the caller reports the span as
            ' undeterminable.
            If tsd.BeginDateTime_.HasValue Then
                dtmTest = tsd.BeginDateTime_.GetValueOrDefault()

                ' A test scale other than H or L becomes Item, which the scale test below treats
                ' as "any scale". The first time-and-type match then wins whatever its scale.
                Select Case tsd.SpanScaleCode
                    Case XmlQACert.SpanScaleCodeType.H
                        mpScale = XmlQACert.SpanScaleCodeType.H
                    Case XmlQACert.SpanScaleCodeType.L
                        mpScale = XmlQACert.SpanScaleCodeType.L
                    Case Else
                        mpScale = XmlQACert.SpanScaleCodeType.Item
                End Select

                Select Case cd.ComponentTypeCode
                    Case ComponentTypeCodeType.NOX
                        spanCompType = SpanComponentTypeCodeType.NOX
                    Case ComponentTypeCodeType.O2
                        spanCompType = SpanComponentTypeCodeType.O2
                    Case ComponentTypeCodeType.SO2
                        spanCompType = SpanComponentTypeCodeType.SO2
                    Case ComponentTypeCodeType.CO2
                        spanCompType = SpanComponentTypeCodeType.CO2
                    Case Else
                        Return
                End Select

                ' Several locations may share the USPID. They are searched in list order, and a
                ' match in an earlier one ends the search.
                For Each mld As MonitoringLocationData In mp.MonitoringLocationData
                    If mld.USPID = tsd.USPID Then
                        For Each ud As UnitData In mld.UnitData
                            For Each msd As MonitoringSpanData In ud.MonitoringSpanData
                                ' A span row matches when the test's begin hour is at or after
                                ' the row's begin hour and before its end hour, so a test starting
                                ' exactly on a row's begin hour uses that row;
                                ' FindSpanData uses inclusive bounds. Only UnitData spans are
                                ' searched here, not StackPipeData.
                                If msd.BeginDateHour_() <= dtmTest AndAlso msd.EndDateHour_() > dtmTest AndAlso msd.ComponentTypeCode = spanCompType Then
                                    If msd.SpanScaleCode = mpScale OrElse mpScale = XmlQACert.SpanScaleCodeType.Item Then
                                        decSpan = msd.SpanValue_()
                                        ' Only H and L are copied. Any other plan scale is
                                        ' reported back as Item, which then mismatches a test that
                                        ' reported H or L.
                                        Select Case msd.SpanScaleCode
                                            Case XmlQACert.SpanScaleCodeType.L
                                                codeSpan = XmlQACert.SpanScaleCodeType.L
                                            Case XmlQACert.SpanScaleCodeType.H
                                                codeSpan = XmlQACert.SpanScaleCodeType.H
                                            Case XmlQACert.SpanScaleCodeType.Item
                                                codeSpan = XmlQACert.SpanScaleCodeType.Item
                                            Case Else
                                                codeSpan = XmlQACert.SpanScaleCodeType.Item
                                        End Select
                                        Return
                                    End If
                                End If
                            Next
                        Next

                        ' Fallback pass with the same time and scale rules but no component-type
                        ' condition. It runs only when the first pass found nothing, and can
                        ' return another component type's span.
                        For Each ud As UnitData In mld.UnitData
                            For Each msd As MonitoringSpanData In ud.MonitoringSpanData
                                If msd.BeginDateHour_() <= dtmTest AndAlso msd.EndDateHour_() > dtmTest Then
                                    If msd.SpanScaleCode = mpScale OrElse mpScale = XmlQACert.SpanScaleCodeType.Item Then
                                        decSpan = msd.SpanValue_()
                                        Select Case msd.SpanScaleCode
                                            Case XmlQACert.SpanScaleCodeType.L
                                                codeSpan = XmlQACert.SpanScaleCodeType.L
                                            Case XmlQACert.SpanScaleCodeType.H
                                                codeSpan = XmlQACert.SpanScaleCodeType.H
                                            Case XmlQACert.SpanScaleCodeType.Item
                                                codeSpan = XmlQACert.SpanScaleCodeType.Item
                                            Case Else
                                                codeSpan = XmlQACert.SpanScaleCodeType.Item
                                        End Select
                                        Return
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Allowed reference band for each gas level, as fractions of the span with inclusive
        ''' bounds. Example: span 200 gives LOW 40 to 60, MID 100 to 120 and HIGH 160 to 200.
        ''' </summary>
        Private Sub FindValidConcentrationRanges(decSpan As Decimal, lvl As GasLevelCodeType, ByRef decLowLimit As Decimal, ByRef decHighLimit As Decimal)
            Select Case lvl
                Case GasLevelCodeType.LOW
                    decLowLimit = 0.2D * decSpan
                    decHighLimit = 0.3D * decSpan
                Case GasLevelCodeType.MID
                    decLowLimit = 0.5D * decSpan
                    decHighLimit = 0.6D * decSpan
                Case GasLevelCodeType.HIGH
                    decLowLimit = 0.8D * decSpan
                    decHighLimit = decSpan
            End Select
        End Sub

        ''' <summary>
        ''' Lists the linearities the raw data requires. For each unit/stack/pipe and emission
        ''' component, it counts the hours in which that component is the recorded CID, split by
        ''' derived span scale. A scale with at least MCONST_OPHOURS_LINEARITY hours is required.
        ''' NOX and SO2 are exempt on a scale unless some span row for that scale in the quarter
        ''' exceeds 30.
        ''' </summary>
        Private Function FindRequiredLinearities(mp As MonitoringPlan, dpaRawData As DPADictionary) As List(Of RequiredLinearity)
            Dim lstRequired As New List(Of RequiredLinearity)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
                ' Per-unit caches, declared inside the loop so each unit starts fresh. Several
                ' components of the same parameter share one CID array and one span-usage array
                ' instead of rebuilding them.
                Dim dpaNOxCID As DPA(Of String) = Nothing
                Dim dpaNOxSpan As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing
                Dim dpaO2DryCID As DPA(Of String) = Nothing
                Dim dpaO2DrySpan As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing
                Dim dpaO2WetCID As DPA(Of String) = Nothing
                Dim dpaO2WetSpan As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing
                Dim dpaSO2CID As DPA(Of String) = Nothing
                Dim dpaSO2Span As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing
                Dim dpaCO2CID As DPA(Of String) = Nothing
                Dim dpaCO2Span As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing
                Dim dpaCID As DPA(Of String) = Nothing
                Dim dpaSpan As DPA(Of XmlQACert.SpanScaleCodeType) = Nothing

                For Each cd As ComponentData In usp.ComponentData()
                    If IsEmissionComponent(cd) Then
                        Select Case cd.ComponentTypeCode
                            Case ComponentTypeCodeType.NOX
                                If dpaNOxCID Is Nothing Then
                                    dpaNOxCID = FindCIDUsage(mp, usp.ID_(), dpaRawData, cd)
                                End If
                                If dpaNOxSpan Is Nothing Then
                                    dpaNOxSpan = FindSpanUsage(mp, usp.ID_(), dpaRawData, SpanComponentTypeCodeType.NOX, False)
                                End If
                                dpaCID = dpaNOxCID
                                dpaSpan = dpaNOxSpan
                            Case ComponentTypeCodeType.O2
                                If cd.BasisCode = BasisCodeType.W Then
                                    If dpaO2WetCID Is Nothing Then
                                        dpaO2WetCID = FindCIDUsage(mp, usp.ID_(), dpaRawData, cd)
                                    End If
                                    If dpaO2WetSpan Is Nothing Then
                                        dpaO2WetSpan = FindSpanUsage(mp, usp.ID_(), dpaRawData, SpanComponentTypeCodeType.O2, True)
                                    End If
                                    dpaCID = dpaO2WetCID
                                    dpaSpan = dpaO2WetSpan
                                Else
                                    If dpaO2DryCID Is Nothing Then
                                        dpaO2DryCID = FindCIDUsage(mp, usp.ID_(), dpaRawData, cd)
                                    End If
                                    If dpaO2DrySpan Is Nothing Then
                                        dpaO2DrySpan = FindSpanUsage(mp, usp.ID_(), dpaRawData, SpanComponentTypeCodeType.O2, False)
                                    End If
                                    dpaCID = dpaO2DryCID
                                    dpaSpan = dpaO2DrySpan
                                End If
                            Case ComponentTypeCodeType.SO2
                                If dpaSO2CID Is Nothing Then
                                    dpaSO2CID = FindCIDUsage(mp, usp.ID_(), dpaRawData, cd)
                                End If
                                If dpaSO2Span Is Nothing Then
                                    dpaSO2Span = FindSpanUsage(mp, usp.ID_(), dpaRawData, SpanComponentTypeCodeType.SO2, False)
                                End If
                                dpaCID = dpaSO2CID
                                dpaSpan = dpaSO2Span
                            Case ComponentTypeCodeType.CO2
                                If dpaCO2CID Is Nothing Then
                                    dpaCO2CID = FindCIDUsage(mp, usp.ID_(), dpaRawData, cd)
                                End If
                                If dpaCO2Span Is Nothing Then
                                    dpaCO2Span = FindSpanUsage(mp, usp.ID_(), dpaRawData, SpanComponentTypeCodeType.CO2, False)
                                End If
                                dpaCID = dpaCO2CID
                                dpaSpan = dpaCO2Span
                            Case Else
                                dpaCID = Nothing
                                dpaSpan = Nothing
                        End Select

                        ' If either lookup failed, the helper has already raised a message. The
                        ' component is then skipped here and adds no requirement.
                        If dpaCID IsNot Nothing AndAlso dpaSpan IsNot Nothing Then
                            Dim intLowHours As Integer = 0
                            Dim intHighHours As Integer = 0
                            ' Index idx is read from both arrays as the same hour, so the CID item
                            ' and the concentration item behind dpaSpan need the same begin date
                            ' and interval. Example: a component that is CID for 170 L hours and
                            ' 30 H hours gets only an L requirement. Hours left as Item count
                            ' toward neither scale.
                            For idx As Integer = 0 To dpaSpan.Count - 1
                                If cd.ComponentID = dpaCID.GetValue(idx) Then
                                    Select Case dpaSpan.GetValue(idx)
                                        Case XmlQACert.SpanScaleCodeType.H
                                            intHighHours += 1
                                        Case XmlQACert.SpanScaleCodeType.L
                                            intLowHours += 1
                                    End Select
                                End If
                            Next

                            If intLowHours >= MCONST_OPHOURS_LINEARITY Then
                                ' NOX and SO2 start exempt. One span row in the quarter with a
                                ' value above 30 on this scale removes the exemption. Example:
                                ' rows of 25 and 40 make the test required, rows of only 25 keep
                                ' it exempt, and no rows at all keep it exempt too.
                                Dim blnExempt As Boolean = cd.ComponentTypeCode = ComponentTypeCodeType.NOX OrElse cd.ComponentTypeCode = ComponentTypeCodeType.SO2
                                If blnExempt Then
                                    ' The quarter is the one holding the span array's begin date.
                                    ' Nothing rows and rows without a span value cannot lift the
                                    ' exemption.
                                    For Each msd As MonitoringSpanData In usp.GetMonitoringSpanDPAForQuarter_(dpaSpan.BeginDate, cd.ComponentTypeCode, XmlQACert.SpanScaleCodeType.L).Values
                                        If msd IsNot Nothing AndAlso msd.SpanValue_().HasValue AndAlso msd.SpanValue_().GetValueOrDefault() > 30D Then
                                            blnExempt = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Not blnExempt Then
                                    lstRequired.Add(New RequiredLinearity(usp.ID_(), cd.ComponentID, XmlQACert.SpanScaleCodeType.L))
                                End If
                            End If

                            If intHighHours >= MCONST_OPHOURS_LINEARITY Then
                                Dim blnExempt As Boolean = cd.ComponentTypeCode = ComponentTypeCodeType.NOX OrElse cd.ComponentTypeCode = ComponentTypeCodeType.SO2
                                If blnExempt Then
                                    For Each msd As MonitoringSpanData In usp.GetMonitoringSpanDPAForQuarter_(dpaSpan.BeginDate, cd.ComponentTypeCode, XmlQACert.SpanScaleCodeType.H).Values
                                        If msd IsNot Nothing AndAlso msd.SpanValue_().HasValue AndAlso msd.SpanValue_().GetValueOrDefault() > 30D Then
                                            blnExempt = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Not blnExempt Then
                                    lstRequired.Add(New RequiredLinearity(usp.ID_(), cd.ComponentID, XmlQACert.SpanScaleCodeType.H))
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            Return lstRequired
        End Function

        ''' <summary>
        ''' Picks the CID parameter for the component's type, with basis code W choosing the O2Wet
        ''' parameter. It confirms that parameter holds strings and returns the matching item from
        ''' the raw data as is. Every failure raises a Major message and returns Nothing, which
        ''' FindRequiredLinearities treats as "skip this component".
        ''' </summary>
        Private Function FindCIDUsage(mp As MonitoringPlan, strUSPID As String, dpaRawData As DPADictionary, cdComponent As ComponentData) As DPA(Of String)
            Dim cidParam As BreezeHourlyParameterEnum

            Select Case cdComponent.ComponentTypeCode
                Case ComponentTypeCodeType.NOX
                    cidParam = BreezeHourlyParameterEnum.NOxppm_CID
                Case ComponentTypeCodeType.O2
                    If cdComponent.BasisCode = BasisCodeType.W Then
                        cidParam = BreezeHourlyParameterEnum.O2Wet_CID
                    Else
                        cidParam = BreezeHourlyParameterEnum.O2Dry_CID
                    End If
                Case ComponentTypeCodeType.SO2
                    cidParam = BreezeHourlyParameterEnum.SO2ppm_CID
                Case ComponentTypeCodeType.CO2
                    cidParam = BreezeHourlyParameterEnum.CO2_CID
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0034", String.Format("Invalid component type specified for span data retrieval of '{0}'.", cdComponent.ComponentTypeCode.ToString()))
                    Return Nothing
            End Select

            Dim strItem As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), strUSPID, cidParam, Nothing)
            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(cidParam) IsNot GetType(String) Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0035", String.Format("Invalid Breeze data type specified for CID data retrieveal of '{0}'.", cdComponent.ComponentTypeCode.ToString()))
                Return Nothing
            End If

            Dim dpaCID As DPA(Of String) = TryCast(dpaRawData.ItemOrNothing(strItem), DPA(Of String))
            If dpaCID IsNot Nothing Then
                Return dpaCID
            End If

            MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0036", String.Format("Unable to retrieve component data for '{0}', invalid type casting for parameter.", cdComponent.ComponentTypeCode.ToString()))
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the LikeKindCID of the first period for the same unit and original component
        ''' whose range includes the test's end hour. The range includes FirstDateHour but not
        ''' LastDateHour, so a test ending exactly at LastDateHour does not match. A missing end
        ''' time reads as MinValue, and no match gives "".
        ''' </summary>
        Private Function LKCIDReplacement(tsd As TestSummaryData, LKUsage As List(Of ILKAnalyzerUsagePeriod)) As String
            Dim strResult As String = ""

            If LKUsage Is Nothing OrElse LKUsage.Count = 0 OrElse tsd Is Nothing Then
                Return strResult
            End If

            Dim dtmEnd As DateTime = tsd.EndDateTime_.GetValueOrDefault()
            For Each lkPeriod As ILKAnalyzerUsagePeriod In LKUsage
                If lkPeriod.UnitStackID = tsd.USPID AndAlso lkPeriod.OriginalCID = tsd.ComponentID AndAlso dtmEnd >= lkPeriod.FirstDateHour AndAlso dtmEnd < lkPeriod.LastDateHour Then
                    strResult = lkPeriod.LikeKindCID
                    Exit For
                End If
            Next

            Return strResult
        End Function

        ''' <summary>
        ''' Builds an hourly span-scale array for one unit and component type from its concentration
        ''' data. Each hour with a usable value is set to L or H using the plan span rows in effect
        ''' at that hour, and the rest stay Item. Lookup failures raise a Major message and return
        ''' Nothing.
        ''' </summary>
        Private Function FindSpanUsage(mp As MonitoringPlan, strUSPID As String, dpaRawData As DPADictionary, intCompType As SpanComponentTypeCodeType,
                Optional blnWetBasis As Boolean = False) As DPA(Of XmlQACert.SpanScaleCodeType)
            Dim dpaResult As DPA(Of XmlQACert.SpanScaleCodeType)
            Dim concParam As BreezeHourlyParameterEnum
            Dim strItem As String
            Dim dpaConc As DPANumeric(Of TermiteDecimalMC)
            Dim msdLow As MonitoringSpanData
            Dim msdHigh As MonitoringSpanData

            Select Case intCompType
                Case SpanComponentTypeCodeType.NOX
                    concParam = BreezeHourlyParameterEnum.NOxppm_VMC
                Case SpanComponentTypeCodeType.O2
                    If Not blnWetBasis Then
                        concParam = BreezeHourlyParameterEnum.O2Dry_VMC
                    Else
                        concParam = BreezeHourlyParameterEnum.O2Wet_VMC
                    End If
                Case SpanComponentTypeCodeType.SO2
                    concParam = BreezeHourlyParameterEnum.SO2ppm_VMC
                Case SpanComponentTypeCodeType.CO2
                    concParam = BreezeHourlyParameterEnum.CO2_VMC
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0037", String.Format("Invalid span component type specified for span data retrieveal of '{0}'.", intCompType.ToString()))
                    Return Nothing
            End Select

            strItem = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), strUSPID, concParam, Nothing)
            If HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(concParam) IsNot GetType(TermiteDecimalMC) Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0038", String.Format("Invalid Breeze data type specified for span data retrieveal of '{0}'.", intCompType.ToString()))
                Return Nothing
            End If

            dpaConc = TryCast(dpaRawData.ItemOrNothing(strItem), DPANumeric(Of TermiteDecimalMC))
            If dpaConc Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0039", String.Format("Unable to retrieve span data for '{0}', invalid type casting for parameter.", intCompType.ToString()))
                Return Nothing
            End If

            ' The result has the same begin date, count and interval as the concentration array.
            ' Index idx then means the same hour here, in dpaConc and in the CID array of
            ' FindRequiredLinearities.
            dpaResult = New DPA(Of XmlQACert.SpanScaleCodeType)("Span Usage", dpaConc.BeginDate, dpaConc.Count, dpaConc.Interval, intCompType.ToString())
            ' Every hour starts as Item, so hours that no branch below classifies, such as down or
            ' valueless hours, count toward neither scale.
            dpaResult.SetAllValues(XmlQACert.SpanScaleCodeType.Item, True)

            ' Rows in effect at the first hour. They are refreshed only when an hour falls outside
            ' a cached row's range, which avoids a plan search every hour.
            msdLow = FindSpanData(mp, strUSPID, intCompType, XmlQACert.SpanScaleCodeType.L, dpaResult.BeginDate)
            msdHigh = FindSpanData(mp, strUSPID, intCompType, XmlQACert.SpanScaleCodeType.H, dpaResult.BeginDate)

            For idx As Integer = 0 To dpaResult.Count - 1
                Dim dtmHour As DateTime = dpaResult.TimestampForIndex(idx)
                Dim tdValue As TermiteDecimalMC = dpaConc.GetVMC_DecimalMC(idx)

                ' The cache covers the row's begin hour up to, but not including, its end hour,
                ' while FindSpanData matches an end hour inclusively.
                If msdLow Is Nothing OrElse dtmHour < msdLow.BeginDateHour_() OrElse dtmHour >= msdLow.EndDateHour_() Then
                    msdLow = FindSpanData(mp, strUSPID, intCompType, XmlQACert.SpanScaleCodeType.L, dtmHour)
                End If
                If msdHigh Is Nothing OrElse dtmHour < msdHigh.BeginDateHour_() OrElse dtmHour >= msdHigh.EndDateHour_() Then
                    msdHigh = FindSpanData(mp, strUSPID, intCompType, XmlQACert.SpanScaleCodeType.H, dtmHour)
                End If

                ' Hours that MCFunctions.IsMonitorCodeDown flags, or that have no value, stay
                ' Item.
                If Not MCFunctions.IsMonitorCodeDown(tdValue.MC) AndAlso tdValue.HasValue Then
                    If msdLow IsNot Nothing Then
                        ' Either test selects L: the value is below the transition point, or at
                        ' most the L span. Example: transition point 40, span 50 and value 45
                        ' fails the first test and passes the second, so the hour is L.
                        If (msdLow.ScaleTransitionPoint_().HasValue AndAlso tdValue.ValueOrZero < msdLow.ScaleTransitionPoint_().GetValueOrDefault()) OrElse
                           (msdLow.SpanValue_().HasValue AndAlso tdValue.ValueOrZero <= msdLow.SpanValue_().GetValueOrDefault()) Then
                            dpaResult.SetValue(idx, XmlQACert.SpanScaleCodeType.L)
                            Continue For
                        End If
                    End If
                    ' Values above the L limits become H only when an H row exists and has no
                    ' DefaultHighRange_. Otherwise the hour stays Item. Example: value 80 with an
                    ' H row that has a default high range stays Item.
                    If msdHigh IsNot Nothing Then
                        If Not msdHigh.DefaultHighRange_().HasValue Then
                            dpaResult.SetValue(idx, XmlQACert.SpanScaleCodeType.H)
                        End If
                    End If
                End If
            Next

            Return dpaResult
        End Function

        ''' <summary>
        ''' Returns the first span row for the location, component type and scale whose begin and
        ''' end hours include dtmDate, with both bounds inclusive. UnitData rows are searched before
        ''' StackPipeData rows, and the function returns Nothing when none match.
        ''' </summary>
        Public Function FindSpanData(mp As MonitoringPlan, strUSPID As String, intCompType As SpanComponentTypeCodeType,
                intSpanScale As XmlQACert.SpanScaleCodeType, dtmDate As DateTime) As MonitoringSpanData

            For Each mld As MonitoringLocationData In mp.MonitoringLocationData
                If mld.USPID = strUSPID Then
                    For Each ud As UnitData In mld.UnitData
                        For Each msd As MonitoringSpanData In ud.MonitoringSpanData
                            If msd.ComponentTypeCode = intCompType AndAlso msd.SpanScaleCode = intSpanScale AndAlso msd.BeginDateHour_() <= dtmDate AndAlso msd.EndDateHour_() >= dtmDate Then
                                Return msd
                            End If
                        Next
                    Next
                    For Each spd As StackPipeData In mld.StackPipeData
                        For Each msd As MonitoringSpanData In spd.MonitoringSpanData
                            If msd.ComponentTypeCode = intCompType AndAlso msd.SpanScaleCode = intSpanScale AndAlso msd.BeginDateHour_() <= dtmDate AndAlso msd.EndDateHour_() >= dtmDate Then
                                Return msd
                            End If
                        Next
                    Next
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' One reported problem, tagged with its unit, component, severity and display level. The
        ''' parameterless constructor is private and the full one is Friend, so code outside this
        ''' assembly can read entries but cannot create them.
        ''' </summary>
        Public Class LinearityConflicts
            Public Severity As LinConflictSeverityEnum
            Public USPID As String
            Public CID As String
            Public UserDisplay As LinConflictUserDisplayLevelEnum
            Public Description As String

            Private Sub New()
            End Sub

            Friend Sub New(lvl As LinConflictSeverityEnum, unit As String, component As String, display As LinConflictUserDisplayLevelEnum, dsc As String)
                Severity = lvl
                USPID = unit
                CID = component
                UserDisplay = display
                Description = dsc
            End Sub

            ''' <summary>
            ''' In this module Offline comes only from CheckOnlineStatus, and Failed only from the
            ''' failed-result pass of CheckLinearities.
            ''' </summary>
            Public Enum LinConflictSeverityEnum As Integer
                Info = 0
                Warning = 1
                Serious = 2
                Offline = 3
                Failed = 4
            End Enum

            ''' <summary>
            ''' YesWithMsgBox is used here only for failed tests. No is used only for gas-code parse
            ''' errors.
            ''' </summary>
            Public Enum LinConflictUserDisplayLevelEnum As Integer
                No = 0
                Yes = 1
                YesWithMsgBox = 2
            End Enum
        End Class

        ''' <summary>
        ''' One required test for a unit/stack/pipe, component and span scale.
        ''' FindRequiredLinearities creates these, and CheckForMissingLinearities matches each
        ''' against the supplied tests by all three fields.
        ''' </summary>
        Friend Class RequiredLinearity
            Public USPID As String = ""
            Public CID As String = ""
            Public Range As XmlQACert.SpanScaleCodeType = XmlQACert.SpanScaleCodeType.Item

            Private Sub New()
            End Sub

            Friend Sub New(strUSPID As String, strCID As String, intRange As XmlQACert.SpanScaleCodeType)
                USPID = strUSPID
                CID = strCID
                Range = intRange
            End Sub
        End Class

    End Module
End Namespace
