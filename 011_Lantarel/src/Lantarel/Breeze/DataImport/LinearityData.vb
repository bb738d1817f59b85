' Imports CGA/linearity test records for one calendar quarter and turns them into TestSummaryData
' objects, each with per-gas-level summaries, injections and protocol gas entries; it also writes
' edited tests back. The back end is chosen by di.COMVersion. The Access/Jet path reads one joined
' SQL query and saves with UPDATE statements; the interface path gets CGALinRecordWrapper objects,
' changes them in place and passes them to SaveCGALin. Imported data is matched to the monitoring
' plan's units/stacks and components, then LinearityFunctions fills in means, errors, result and
' begin/end times, and CalculateTestNumbers builds each test number. The Tag properties carry
' identity for the round trip: integer record IDs on the Access path, wrapper objects on the
' interface path, so a test can only be saved by the back end that loaded it. Problems are
' reported through MessageRaising rather than thrown.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.General
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType

Namespace Lantarel.Breeze.DataImport
    ''' <summary>
    ''' Holds only shared functions and one private nested row type; no instance state is kept
    ''' between calls, so every import or save works only from its arguments.
    ''' </summary>
    Public Class LinearityData
        ''' <summary>
        ''' Private so the class cannot be instantiated; all members are Shared.
        ''' </summary>
        Private Sub New()
            ' do not use
        End Sub

        ''' <summary>
        ''' Entry point for linearity import; picks the back end from di.COMVersion. Both back ends
        ''' return a list whose tests already have computed summaries and test numbers.
        ''' </summary>
        Public Shared Function GetLinearitiesForQuarter(ByVal mpMonPlan As MonitoringPlan, ByVal di As DIWrapper, ByVal anyDateInQtr As Date) As List(Of TestSummaryData)
            Dim tsdList As List(Of TestSummaryData) = Nothing
            Select Case di.COMVersion
                Case COMWrapperVersion.AccessDB
                    tsdList = LinearityData.GetLinearitiesForQuarter_AccessDB(mpMonPlan, di, anyDateInQtr)
                Case COMWrapperVersion.CedsDInterface
                    tsdList = LinearityData.GetLinearitiesForQuarter_DIWrapper(mpMonPlan, di, anyDateInQtr)
                ' Any other wrapper version gets an empty list rather than Nothing, so callers can
                ' always iterate the result.
                Case Else
                    tsdList = New List(Of TestSummaryData)
            End Select
            Return tsdList
        End Function

        ''' <summary>
        ''' Relies on the query's ORDER BY (RecordID, then GasLevel): each row is one injection, a
        ''' change of RecordID starts a new test, and a change of level within a test selects that
        ''' level's summary. For example, rows (rec 7, level 1), (7, 1), (7, 2), (9, 1) give two
        ''' tests: test 7 has CAL_L with two injections and CAL_M with one, and test 9 has CAL_L
        ''' with one.
        ''' </summary>
        Private Shared Function GetLinearitiesForQuarter_AccessDB(ByVal mpMonPlan As MonitoringPlan, ByVal di As DIWrapper, ByVal anyDateInQtr As Date) As List(Of TestSummaryData)
            Dim tsdList As New List(Of TestSummaryData)
            Dim tsdLin As TestSummaryData = Nothing
            Dim tsdLinSumItem As LinearitySummaryData = Nothing
            Dim tsdInjItem As LinearityInjectionData = Nothing
            ' Both start at -1, which no real record ID or level equals, so the first row always
            ' opens a new test and a new level summary.
            Dim iLastRecID As Integer = -1
            Dim iLastLvl As Integer = -1

            ' A Nothing query means no usable PIDs or components; the empty list is returned
            ' before any connection is opened.
            Dim sSQL As String = AssembleRetrieveSQL(mpMonPlan, di, anyDateInQtr)
            If (sSQL Is Nothing) Then
                Return tsdList
            End If

            ' The connection is opened before the Try, so it is closed by the Finally below
            ' together with the reader, even when a row throws.
            Dim cn As System.Data.IDbConnection = MSJetDB.OpenDB(di.SelectedDahs_DataDBName)
            Dim dr As System.Data.IDataReader = Nothing
            Try
            ' One reader streams every joined CGALin/CGALinGasInj row; all grouping state lives in
            ' the locals above, so rows must be consumed in query order.
            dr = MSJetDB.GetDataReader(cn, sSQL)
            Do While dr.Read()
                Dim qrd As QueryResultData = Nothing
                ' qrd comes back Nothing only when the CGALin record ID itself could not be read;
                ' such a row is skipped entirely and does not move iLastRecID or iLastLvl. Rows
                ' that failed on a later field still arrive with those fields at their defaults.
                ReadLinearityRecord(dr, qrd)
                If (qrd IsNot Nothing) Then
                    Dim iThisRecID As Integer = qrd.CGALinRecordID
                    ' A null GasLevel becomes 0, which matches no level case below, so that row's
                    ' injection is dropped.
                    Dim iThisLvl As Integer = qrd.GasLevel.GetValueOrDefault
                    ' The level is reset to -1 when a new test starts, so the level switch below
                    ' always runs for a new test's first row. Without the reset, a test whose
                    ' first level equals the previous test's last level would keep the old
                    ' summary, and its injection would land in the previous test.
                    If (iThisRecID <> iLastRecID) Then
                        'new RecID
                        iLastLvl = -1
                        ' The new test is added to the list at once; the calculations after the
                        ' loop fill in the rest.
                        tsdLin = New TestSummaryData
                        tsdList.Add(tsdLin)
                        ' The integer CGALin RecordID is kept here; the save path rejects any Tag
                        ' that is not numeric and greater than 0.
                        tsdLin.Tag = iThisRecID

                        ' Fields that CGALin does not hold are set empty. LINE is the type the save
                        ' routines require.
                        tsdLin.MonitoringSystemID = ""
                        ' CGALin holds no values for these fields, so they are set to empty
                        ' strings, and LINE is the type that both save routines check for.
                        tsdLin.TestDescription = ""
                        tsdLin.Year = ""
                        tsdLin.Quarter = ""
                        tsdLin.TestComment = ""
                        tsdLin.TestTypeCode = TestTypeCodeType.LINE

                        Dim uspThis As XmlMonPlan.IUnitStackPipe = Nothing
                        Dim sUSPID As String = ""
                        ' The row's unit PID is translated to the plan's unit/stack ID. The ID is
                        ' kept only when the plan actually contains that unit/stack; otherwise it
                        ' is blanked and a warning is raised below, leaving USPID unassigned on
                        ' the test.
                        If qrd.CGALinPID.HasValue Then
                            sUSPID = di.Utils_GetEDRUnitIDForCedarUnit(qrd.CGALinPID.Value)
                            uspThis = mpMonPlan.FindUnitStackPipe_(sUSPID)
                            If (uspThis Is Nothing) Then
                                sUSPID = ""
                            End If
                        End If
                        If (sUSPID <> "") Then
                            tsdLin.USPID = sUSPID
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0300", String.Format("Cannot find associated Unit/Stack for CID '{0}' in the specified Monitoring Plan, CGA/Lin Record ID '{1}'.", qrd.CompID, tsdLin.Tag))
                        End If

                        ' The component ID is copied from the row even when the plan lacks it, so
                        ' such tests are still listed but get no calculated results after the
                        ' loop.
                        tsdLin.ComponentID = qrd.CompID

                        Dim compData As ComponentData = Nothing
                        If (uspThis IsNot Nothing) Then
                            compData = uspThis.FindComponent_(qrd.CompID)
                        End If
                        If (compData Is Nothing) Then
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0299", String.Format("Cannot find associated CID '{0}' in the specified Monitoring Plan, CGA/Lin Record ID '{1}'.", tsdLin.ComponentID, tsdLin.Tag))
                        End If

                        ' Scale codes: 3 means high and 1 means low. A stored 0, or a null (which
                        ' GetValueOrDefault turns into 0), makes the span scale come from the
                        ' plan's analyzer range in effect at the test time. Any other number gives
                        ' DUAL and a warning.
                        Select Case qrd.AnalyzerScale.GetValueOrDefault
                            Case 3
                                tsdLin.SpanScaleCode = SpanScaleCodeType.H
                            Case 1
                                tsdLin.SpanScaleCode = SpanScaleCodeType.L
                            Case 0
                                ' flag case, indicates dual scale. find range code.
                                Dim akRange As AnalyzerRangeData = Nothing
                                If (compData IsNot Nothing) AndAlso (qrd.CGALinTStamp.HasValue) Then
                                    ' The lookup time is the CGALin timestamp plus the hour of the
                                    ' injection timestamp; minutes are dropped. For example, a
                                    ' test stamp at midnight with an injection at 14:35 looks up
                                    ' the range at 14:00 of that day.
                                    akRange = compData.FindAnalyzerRange_(qrd.CGALinTStamp.GetValueOrDefault.AddHours(qrd.CGALinGasInjTStamp.GetValueOrDefault.Hour))
                                End If
                                ' A plan range of DUAL is reported because the stored 0 implied
                                ' one range; any other range code leaves SpanScaleCode at its
                                ' default.
                                If (akRange IsNot Nothing) Then
                                    Select Case akRange.AnalyzerRangeCode
                                        Case AnalyzerRangeCodeType.H
                                            tsdLin.SpanScaleCode = SpanScaleCodeType.H
                                        Case AnalyzerRangeCodeType.L
                                            tsdLin.SpanScaleCode = SpanScaleCodeType.L
                                        Case AnalyzerRangeCodeType.DUAL
                                            'error condition!
                                            tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0301", String.Format("Imported Linearity data indicates a single scale analyzer but the Monitor Plan indicates dual range used, CGA/Lin Record ID '{0}'.", tsdLin.Tag))
                                        Case Else
                                            'do nothing
                                    End Select
                                Else
                                    'error condition!
                                    MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0394", String.Format("No analyzer range data found for CGA/Lin Record ID '{0}', unable to determine analyzer scale code.", tsdLin.Tag))
                                    ' Reached when the component is unknown, the test has no
                                    ' timestamp, or no range covers the time; DUAL is recorded so
                                    ' the field is never left unset here.
                                    tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                                End If
                            Case Else
                                'error condition!
                                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0302", String.Format("Unknown analyzer scale code '{0}' imported, CGA/Lin Record ID '{1}'.", qrd.AnalyzerScale.GetValueOrDefault, tsdLin.Tag))
                                tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                        End Select
                        ' PA marks an aborted test. PS is a placeholder that the calculation after
                        ' the loop replaces with the computed result for tests that are not
                        ' aborted.
                        If qrd.IsAborted Then
                            tsdLin.TestResultCode = TestSummaryTestResultCodeType.PA
                        Else
                            tsdLin.TestResultCode = TestSummaryTestResultCodeType.PS
                        End If

                        ' The raw reason is upper-cased and trimmed before matching; a Nothing or
                        ' empty value stays as it is and falls into Case Else.
                        Dim sReasonRaw As String = qrd.Reasons
                        If (Not String.IsNullOrEmpty(sReasonRaw)) Then
                            sReasonRaw = sReasonRaw.ToUpper.Trim
                        End If
                        ' Each reason maps to a reason code plus a grace flag: the "G" forms add
                        ' grace to QA and to RECERT. For example, " rg " becomes "RG", which gives
                        ' RECERT with grace Y. Null or unknown text becomes QA without grace, with
                        ' an Information message; the query has already left out AL and OF.
                        Select Case sReasonRaw
                            Case "QA", "Q"
                                tsdLin.TestReasonCode = TestReasonCodeType.QA
                                tsdLin.GracePeriodIndicator = IndicatorType.N
                            Case "RECERT", "R", "RQ"
                                tsdLin.TestReasonCode = TestReasonCodeType.RECERT
                                tsdLin.GracePeriodIndicator = IndicatorType.N
                            Case "INITIAL", "C"
                                tsdLin.TestReasonCode = TestReasonCodeType.INITIAL
                                tsdLin.GracePeriodIndicator = IndicatorType.N
                            Case "DIAG", "D"
                                tsdLin.TestReasonCode = TestReasonCodeType.DIAG
                                tsdLin.GracePeriodIndicator = IndicatorType.N
                            Case "G"
                                tsdLin.TestReasonCode = TestReasonCodeType.QA
                                tsdLin.GracePeriodIndicator = IndicatorType.Y
                            Case "RG"
                                tsdLin.TestReasonCode = TestReasonCodeType.RECERT
                                tsdLin.GracePeriodIndicator = IndicatorType.Y
                            Case Else
                                tsdLin.TestReasonCode = TestReasonCodeType.QA
                                tsdLin.GracePeriodIndicator = IndicatorType.N
                                ' flag case, bad test reason, change the reason and add a message.
                                MessageRaising.RaiseMessage(SeverityLevel.Information, "BDI-0303", String.Format("Unknown test reason '{0}' imported for Linearity test. Changed reason to 'QA'.", sReasonRaw), _
                                             "CID=" & tsdLin.ComponentID, "CGA/Lin Record ID=" & CStr(tsdLin.Tag))
                        End Select

                        ' protocol gas data
                        For Each lvl As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                            ' Protocol gas data comes from the CGALin columns, which repeat on
                            ' every joined row, so it is read once per test, on the test's first
                            ' row. Exactly one entry is added for each GasLevelCodeType value,
                            ' even when that level's cylinder fields are empty; qrd(lvl) is the
                            ' default VendorID property.
                            Dim pgpData As New ProtocolGasData
                            pgpData.GasLevelCode = lvl
                            pgpData.VendorIdentifier = qrd(lvl).Trim.ToUpper
                            pgpData.CylinderIdentifier = CylinderIDUtilities.FixCylinderID(qrd.CylinderID(lvl).Trim)
                            pgpData.ExpirationDate_ = qrd.ExpirationDate(lvl)
                            ' GasCode can be Nothing when the gas-code columns are missing, hence
                            ' the fallback to "". A legacy code is converted only when it is both
                            ' flagged as legacy and is a name defined in LegacyGasTypeCodesEnum,
                            ' because Enum.Parse would throw otherwise; every code is then
                            ' normalized.
                            Dim sGasCode As String = If(qrd.GasCode(lvl), "").Trim
                            If GasTypeCodeUtilities.IsLegacyGasCode(sGasCode) AndAlso _
                             System.Enum.IsDefined(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), sGasCode) Then
                                Dim lgtce As GasTypeCodeUtilities.LegacyGasTypeCodesEnum = System.Enum.Parse(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), sGasCode)
                                sGasCode = GasTypeCodeUtilities.ConvertLegacyCode(lgtce)
                                MessageRaising.RaiseMessage(SeverityLevel.SuccessNotice, "BDI-0501", String.Format("Using gas code '{0}' instead of '{1}'.", sGasCode, lgtce.ToString), _
                                             "CID=" & tsdLin.ComponentID, "CGA/Lin Record ID=" & CStr(tsdLin.Tag))
                            End If
                            sGasCode = GasTypeCodeUtilities.NormalizeGasTypeCodeList(sGasCode)
                            pgpData.GasTypeCode = sGasCode
                            tsdLin.ProtocolGasData.Add(pgpData)
                        Next
                    End If

                    ' The level summary is switched only when the level changes.
                    ' GetLinearityGasSummary_ is checked first so that a level reappearing within
                    ' the same test reuses its summary instead of adding a second one.
                    If iThisLvl <> iLastLvl Then
                        'new level
                        Select Case iThisLvl
                            Case 1
                                tsdLinSumItem = tsdLin.GetLinearityGasSummary_(GasLevelCodeType.CAL_L)
                                If (tsdLinSumItem Is Nothing) Then
                                    tsdLinSumItem = New LinearitySummaryData
                                    tsdLinSumItem.GasLevelCode = GasLevelCodeType.CAL_L
                                    tsdLin.AddLinearityGasSummary_(tsdLinSumItem)
                                End If
                            Case 2
                                tsdLinSumItem = tsdLin.GetLinearityGasSummary_(GasLevelCodeType.CAL_M)
                                If (tsdLinSumItem Is Nothing) Then
                                    tsdLinSumItem = New LinearitySummaryData
                                    tsdLinSumItem.GasLevelCode = GasLevelCodeType.CAL_M
                                    tsdLin.AddLinearityGasSummary_(tsdLinSumItem)
                                End If
                            Case 3
                                tsdLinSumItem = tsdLin.GetLinearityGasSummary_(GasLevelCodeType.CAL_H)
                                If (tsdLinSumItem Is Nothing) Then
                                    tsdLinSumItem = New LinearitySummaryData
                                    tsdLinSumItem.GasLevelCode = GasLevelCodeType.CAL_H
                                    tsdLin.AddLinearityGasSummary_(tsdLinSumItem)
                                End If
                            ' Levels other than 1–3 clear the current summary, so injections are
                            ' skipped until a known level appears.
                            Case Else
                                tsdLinSumItem = Nothing
                        End Select
                    End If

                    If tsdLinSumItem IsNot Nothing Then
                        tsdInjItem = New LinearityInjectionData
                        ' The CGALinGasInj RecordID is kept so that AssembleUpdateInjectionSQL can
                        ' target the same row on save.
                        tsdInjItem.Tag = qrd.CGALinGasInjRecordID

                        ' Both timestamps are needed; if either is missing, the injection time is
                        ' cleared and a warning raised.
                        If qrd.CGALinTStamp.HasValue AndAlso qrd.CGALinGasInjTStamp.HasValue Then
                            ' A date part of zero as an OLE Automation date means the injection
                            ' stamp carries a time only. The date then comes from the test's own
                            ' timestamp, while hour and minute still come from the injection
                            ' stamp.
                            If qrd.CGALinGasInjTStamp.Value.Date.ToOADate <> 0R Then
                                tsdInjItem.InjectionDate = qrd.CGALinGasInjTStamp.Value.Date
                            Else
                                'flag case, sending both times. set time from date.
                                tsdInjItem.InjectionDate = qrd.CGALinTStamp.Value
                            End If
                            ' Hour and minute are stored as unpadded strings, for example 9 and 5
                            ' for 09:05.
                            tsdInjItem.InjectionHour = qrd.CGALinGasInjTStamp.Value.Hour.ToString
                            tsdInjItem.InjectionMinute = qrd.CGALinGasInjTStamp.Value.Minute.ToString
                        Else
                            'error condition!
                            tsdInjItem.InjectionDateTime_ = Nothing
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0304", String.Format("Unknown Linearity time imported for Linearity test CID '{0}', CGA/Lin Injection Record ID '{1}'.", tsdLin.ComponentID, tsdInjItem.Tag))
                        End If

                        ' A missing response or reference is left as Nothing and reported, but the
                        ' injection is still added to its level.
                        If (qrd.CEMSResponse.HasValue) Then
                            tsdInjItem.MeasuredValue_ = qrd.CEMSResponse.Value
                        Else
                            tsdInjItem.MeasuredValue_ = Nothing
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0305", String.Format("Unknown Linearity response imported for Linearity test CID '{0}', CGA/Lin Injection Record ID '{1}'.", tsdLin.ComponentID, tsdInjItem.Tag))
                        End If

                        If (qrd.RefVal.HasValue) Then
                            tsdInjItem.ReferenceValue_ = qrd.RefVal.Value
                        Else
                            tsdInjItem.ReferenceValue_ = Nothing
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0306", String.Format("Unknown Linearity reference imported for Linearity test CID '{0}', CGA/Lin Injection Record ID '{1}'.", tsdLin.ComponentID, tsdInjItem.Tag))
                        End If

                        ' Injections keep the query's order: for a given record and level, they
                        ' are sorted by CGALin timestamp, then injection timestamp.
                        tsdLinSumItem.LinearityInjectionData.Add(tsdInjItem)
                    End If

                    ' Updated only for rows that produced a record, so a skipped row does not
                    ' break the grouping.
                    iLastRecID = iThisRecID
                    iLastLvl = iThisLvl
                End If
            Loop
            Finally
                ' The reader is closed before its connection. This runs even when reading a row
                ' throws, after which the exception continues to the caller.
                If (dr IsNot Nothing) Then
                    dr.Close()
                End If
                cn.Close()
            End Try

            ' Results are computed only after all rows are read, because each level's means need
            ' every injection of that level. The unit/stack and component are looked up again from
            ' the plan, and tests whose USPID or component is not found keep PS or PA with no
            ' begin or end time.
            For Each tsdLin In tsdList
                Dim liSummaryResult As LinearityFunctions.LinearityInjectionSummaryResult = Nothing
                Dim liErrorResult As LinearityFunctions.LinearityInjectionErrorResult = Nothing
                Dim ltsSummaryResult As LinearityFunctions.LinearityTestSummarySummaryResult = Nothing
                Dim uspThis As XmlMonPlan.IUnitStackPipe = mpMonPlan.FindUnitStackPipe_(tsdLin.USPID)
                Dim cdThis As ComponentData = Nothing
                If (uspThis IsNot Nothing) Then
                    cdThis = uspThis.FindComponent_(tsdLin.ComponentID)
                End If
                If (cdThis IsNot Nothing) Then
                    ' Every level present on the test gets mean measured and mean reference
                    ' values, plus error values that depend on the component type.
                    For Each gtLevel As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                        tsdLinSumItem = tsdLin.GetLinearityGasSummary_(gtLevel)
                        If (tsdLinSumItem Is Nothing) Then Continue For
                        liSummaryResult = LinearityFunctions.CalculateInjectionSummary(tsdLinSumItem.LinearityInjectionData)
                        liErrorResult = LinearityFunctions.CalculateInjectionErrors(cdThis.ComponentTypeCode, liSummaryResult.ReferenceMean, liSummaryResult.MeasuredMean)
                        tsdLinSumItem.MeanMeasuredValue_ = liSummaryResult.MeasuredMean
                        tsdLinSumItem.MeanReferenceValue_ = liSummaryResult.ReferenceMean
                        ' APS is flagged when the level passes on the alternative absolute
                        ' standard but not on the linearity error. PercentError then holds the
                        ' absolute error: one decimal for CO2/O2 and a whole number for NOX/SO2.
                        ' For example, 0.46 for CO2 gives "0.5" and 4.6 for SO2 gives "5". Other
                        ' types use the nullable setter unformatted.
                        If (liErrorResult.PassesAPS = True) And (liErrorResult.PassesLE = False) Then
                            tsdLinSumItem.APSIndicator = IndicatorType.Y
                            Select Case cdThis.ComponentTypeCode
                                Case XmlMonPlan.ComponentTypeCodeType.CO2, XmlMonPlan.ComponentTypeCodeType.O2
                                    tsdLinSumItem.PercentError = String.Format("{0:F1}", liErrorResult.AbsoluteError.Value)
                                Case XmlMonPlan.ComponentTypeCodeType.NOX, XmlMonPlan.ComponentTypeCodeType.SO2
                                    tsdLinSumItem.PercentError = String.Format("{0:F0}", liErrorResult.AbsoluteError.Value)
                                Case Else
                                    tsdLinSumItem.PercentError_ = liErrorResult.AbsoluteError
                            End Select
                        Else
                            ' Otherwise the relative error is stored and APS is N.
                            tsdLinSumItem.APSIndicator = IndicatorType.N
                            tsdLinSumItem.PercentError_ = liErrorResult.RelativeError
                        End If
                    Next
                    ' The test-level summary works over all level summaries. An aborted test keeps
                    ' PA but still gets its begin and end times; any other test takes the computed
                    ' result.
                    ltsSummaryResult = LinearityFunctions.CalculateTestSummarySummary(cdThis.ComponentTypeCode, tsdLin.Items)
                    If tsdLin.TestResultCode = TestSummaryTestResultCodeType.PA Then
                        tsdLin.BeginDateTime_ = ltsSummaryResult.MinimumTime
                        tsdLin.EndDateTime_ = ltsSummaryResult.MaximumTime
                    Else
                        tsdLin.TestResultCode = ltsSummaryResult.Result
                        tsdLin.BeginDateTime_ = ltsSummaryResult.MinimumTime
                        tsdLin.EndDateTime_ = ltsSummaryResult.MaximumTime
                    End If
                End If
            Next

            ' Test numbers are built last because they use BeginDateTime_ and SpanScaleCode, which
            ' are set above.
            CalculateTestNumbers(tsdList)
            Return tsdList
        End Function
        ''' <summary>
        ''' Interface-based import: it first limits PIDs and component IDs to those in the plan,
        ''' then asks the interface for the quarter's tests as wrapper objects, one per test. Unlike
        ''' the Access path, no row grouping is needed: grace and reason are separate values,
        ''' injections come with full date-times, and protocol gases come from a bottle list.
        ''' </summary>
        Private Shared Function GetLinearitiesForQuarter_DIWrapper(ByVal mpMonPlan As MonitoringPlan, ByVal di As DIWrapper, ByVal anyDateInQtr As Date) As List(Of TestSummaryData)
            Dim tsdList As New List(Of TestSummaryData)

            ' A PID is kept only when its ORIS code parses to an integer equal to the plan's
            ' ORISCode_ and its EDR unit ID is a unit/stack in the plan. An ORIS code that does
            ' not parse becomes -1. The PID list must not repeat a PID that passes, because
            ' Dictionary.Add throws on a duplicate key.
            Dim iPIDsToSend() As Integer = di.GetListOf75LinearityPIDs
            Dim iPIDsInPlan As New List(Of Integer)
            Dim uspIndexedByPID As New Dictionary(Of Integer, XmlMonPlan.IUnitStackPipe)
            Dim sCompIDsForPlan As New List(Of String)

            If (iPIDsToSend IsNot Nothing) Then
                For iCurrentPIDIndex As Integer = iPIDsToSend.GetLowerBound(0) To iPIDsToSend.GetUpperBound(0)
                    Dim sUSPID As String = di.Utils_GetEDRUnitIDForCedarUnit(iPIDsToSend(iCurrentPIDIndex))
                    Dim sFacilityID As String = di.Utils_GetORISCodeForCedarUnit(iPIDsToSend(iCurrentPIDIndex))
                    If (Not String.IsNullOrEmpty(sUSPID)) Then
                        sUSPID = sUSPID.Trim
                    End If
                    If (Not String.IsNullOrEmpty(sFacilityID)) Then
                        sFacilityID = sFacilityID.Trim
                    End If
                    Dim iFacilityID As Integer
                    If Not Integer.TryParse(sFacilityID, iFacilityID) Then
                        iFacilityID = -1
                    End If
                    Dim uspFound As XmlMonPlan.IUnitStackPipe = mpMonPlan.FindUnitStackPipe_(sUSPID)
                    If (iFacilityID = mpMonPlan.ORISCode_) AndAlso (uspFound IsNot Nothing) Then
                        iPIDsInPlan.Add(iPIDsToSend(iCurrentPIDIndex))
                        uspIndexedByPID.Add(iPIDsToSend(iCurrentPIDIndex), uspFound)
                    End If
                Next iCurrentPIDIndex
            End If

            ' The component ID filter contains each distinct SO2, NOX, CO2 or O2 component ID
            ' across all units, stacks and pipes; Contains compares IDs with case-sensitive string
            ' equality.
            For Each uspThis As XmlMonPlan.IUnitStackPipe In mpMonPlan.UnitsStacksPipes_
                For Each cdall As XmlMonPlan.ComponentData In uspThis.ComponentData
                    Select Case cdall.ComponentTypeCode
                        Case XmlMonPlan.ComponentTypeCodeType.SO2, XmlMonPlan.ComponentTypeCodeType.NOX, _
                         XmlMonPlan.ComponentTypeCodeType.CO2, XmlMonPlan.ComponentTypeCodeType.O2
                            If Not (sCompIDsForPlan.Contains(cdall.ComponentID)) Then
                                sCompIDsForPlan.Add(cdall.ComponentID)
                            End If
                        Case Else
                            ' do nothing
                    End Select
                Next
            Next

            ' The range runs from the first date of the quarter to its last date-time. A Nothing
            ' result skips mapping, and an empty list is returned.
            Dim lstLinTests As List(Of CGALinRecordWrapper) = _
             di.GetLinearityTestsForBreeze(CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr), CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr), iPIDsInPlan, sCompIDsForPlan)
            If (lstLinTests IsNot Nothing) Then
                Dim tsdLin As TestSummaryData = Nothing
                Dim tsdLinSumItem As LinearitySummaryData = Nothing
                Dim tsdInjItem As LinearityInjectionData = Nothing
                Dim tsdGasItem As ProtocolGasData = Nothing

                For Each cgalin As CGALinRecordWrapper In lstLinTests
                    ' Null entries in the returned list are skipped silently.
                    If (cgalin Is Nothing) Then Continue For
                    tsdLin = New TestSummaryData
                    ' The wrapper object itself is stored. Saving changes this same object and
                    ' hands it back to SaveCGALin, so the Tag must not be replaced.
                    tsdLin.Tag = cgalin

                    tsdLin.MonitoringSystemID = ""
                    tsdLin.TestDescription = ""
                    tsdLin.Year = ""
                    tsdLin.Quarter = ""
                    tsdLin.TestComment = ""
                    tsdLin.TestTypeCode = TestTypeCodeType.LINE

                    Dim uspThis As XmlMonPlan.IUnitStackPipe = Nothing
                    ' Only PIDs that passed the filter are keys, so a test with any other PID gets
                    ' an empty USPID and a warning.
                    If (uspIndexedByPID.ContainsKey(cgalin.TestPID)) Then
                        uspThis = uspIndexedByPID.Item(cgalin.TestPID)
                    End If
                    If (uspThis IsNot Nothing) Then
                        tsdLin.USPID = uspThis.ID_
                    Else
                        tsdLin.USPID = ""
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0492", String.Format("Cannot find associated Unit/Stack for PID '{0}' in the specified Monitoring Plan.", cgalin.TestPID))
                    End If

                    Dim cgallincomp As XmlMonPlan.ComponentData = Nothing
                    If (uspThis IsNot Nothing) Then
                        cgallincomp = uspThis.FindComponent_(cgalin.CID)
                    End If
                    ' The plan's component ID is used when found; otherwise the wrapper's own CID
                    ' is kept, or "" when it has none.
                    If (cgallincomp IsNot Nothing) Then
                        tsdLin.ComponentID = cgallincomp.ComponentID
                    Else
                        If Not String.IsNullOrEmpty(cgalin.CID) Then
                            tsdLin.ComponentID = cgalin.CID
                        Else
                            tsdLin.ComponentID = ""
                        End If
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0493", String.Format("Cannot find associated CID '{0}' in the specified Monitoring Plan.", cgalin.CID))
                    End If

                    Select Case cgalin.AnalyzerSpanScaleCode
                        Case CGALinAnalyzerScaleEnum.High
                            tsdLin.SpanScaleCode = SpanScaleCodeType.H
                        Case CGALinAnalyzerScaleEnum.Low
                            tsdLin.SpanScaleCode = SpanScaleCodeType.L
                        Case CGALinAnalyzerScaleEnum.Dual
                            Dim arThis As XmlMonPlan.AnalyzerRangeData = Nothing
                            ' The plan range is looked up at the first injection's time, and only
                            ' when the test has more than one injection; otherwise the test falls
                            ' through to DUAL with a warning.
                            If (cgallincomp IsNot Nothing) AndAlso (cgalin.Injections_Count > 1) Then
                                Dim dtPossibleT0 As Date? = cgalin.Injections_Item(0).InjectionTime
                                If (dtPossibleT0.HasValue) Then
                                    arThis = cgallincomp.FindAnalyzerRange_(cgalin.Injections_Item(0).InjectionTime.Value)
                                End If
                            End If
                            If (arThis IsNot Nothing) Then
                                ' Any range code other than H, L or DUAL leaves SpanScaleCode at
                                ' its default without a message.
                                Select Case arThis.AnalyzerRangeCode
                                    Case XmlMonPlan.AnalyzerRangeCodeType.H
                                        tsdLin.SpanScaleCode = SpanScaleCodeType.H
                                    Case XmlMonPlan.AnalyzerRangeCodeType.L
                                        tsdLin.SpanScaleCode = SpanScaleCodeType.L
                                    Case XmlMonPlan.AnalyzerRangeCodeType.DUAL
                                        tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0494", String.Format("Imported Linearity data indicates a single scale analyzer but the Monitor Plan indicates dual range used."))
                                End Select
                            Else
                                tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0495", String.Format("Unable to determine analzyer scale code for Linearity test."))
                            End If
                        Case Else
                            tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                            MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0496", String.Format("Unknown analyzer scale code '{0}' imported.", cgalin.AnalyzerSpanScaleCode.ToString))
                    End Select

                    ' As on the Access path, PS is provisional and replaced by the calculation
                    ' below unless the test is aborted.
                    If cgalin.IsAborted Then
                        tsdLin.TestResultCode = TestSummaryTestResultCodeType.PA
                    Else
                        tsdLin.TestResultCode = TestSummaryTestResultCodeType.PS
                    End If

                    If (cgalin.IsGracePeriod) Then
                        tsdLin.GracePeriodIndicator = IndicatorType.Y
                    Else
                        tsdLin.GracePeriodIndicator = IndicatorType.N
                    End If

                    ' A reason value matching none of these cases leaves TestReasonCode
                    ' unassigned; UNKNOWN becomes QA with an Information message.
                    Select Case cgalin.ReasonCode
                        Case CGALinTestReasonEnum.QA
                            tsdLin.TestReasonCode = TestReasonCodeType.QA
                        Case CGALinTestReasonEnum.INITIAL
                            tsdLin.TestReasonCode = TestReasonCodeType.INITIAL
                        Case CGALinTestReasonEnum.RECERT
                            tsdLin.TestReasonCode = TestReasonCodeType.RECERT
                        Case CGALinTestReasonEnum.DIAGNOSTIC
                            tsdLin.TestReasonCode = TestReasonCodeType.DIAG
                        Case CGALinTestReasonEnum.UNKNOWN
                            tsdLin.TestReasonCode = TestReasonCodeType.QA
                            MessageRaising.RaiseMessage(SeverityLevel.Information, "BDI-0497", String.Format("Unknown test reason '{0}' imported for Linearity test.  Changed reason to 'QA'.", cgalin.ReasonCode.ToString))
                    End Select

                    ' Each of Low, Mid and High maps to the plan's gas level and to the wrapper's
                    ' injection indices for it. Any other enum member gets Nothing and is skipped.
                    ' A non-Nothing index array creates a summary even when it is empty.
                    For Each cgalingaslvl As CGALinGasLevelEnum In System.Enum.GetValues(GetType(CGALinGasLevelEnum))
                        Dim gtLevel As GasLevelCodeType = GasLevelCodeType.CAL_L
                        Dim arrGasInjs() As Integer

                        Select Case cgalingaslvl
                            Case CGALinGasLevelEnum.Low
                                gtLevel = GasLevelCodeType.CAL_L
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case CGALinGasLevelEnum.Mid
                                gtLevel = GasLevelCodeType.CAL_M
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case CGALinGasLevelEnum.High
                                gtLevel = GasLevelCodeType.CAL_H
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case Else
                                arrGasInjs = Nothing
                        End Select
                        If (arrGasInjs IsNot Nothing) Then
                            tsdLinSumItem = New LinearitySummaryData
                            tsdLinSumItem.GasLevelCode = gtLevel
                            For Each cgalingasinjindex As Integer In arrGasInjs
                                ' The indices point into the wrapper's injection list, so every
                                ' index must be valid for Injections_Item.
                                Dim cgalingasinj As CGALinInjectionWrapper = cgalin.Injections_Item(cgalingasinjindex)
                                tsdInjItem = New LinearityInjectionData
                                ' The injection wrapper is kept so that saving can write edited
                                ' values back onto it.
                                tsdInjItem.Tag = cgalingasinj

                                ' The interface supplies one full date-time per injection. Missing
                                ' time, response or reference values are left as Nothing without
                                ' the warnings the Access path raises.
                                If cgalingasinj.InjectionTime.HasValue Then
                                    tsdInjItem.InjectionDateTime_ = cgalingasinj.InjectionTime.Value
                                Else
                                    tsdInjItem.InjectionDateTime_ = Nothing
                                End If

                                If cgalingasinj.CEMSResponse.HasValue Then
                                    tsdInjItem.MeasuredValue_ = cgalingasinj.CEMSResponse.Value
                                Else
                                    tsdInjItem.MeasuredValue_ = Nothing
                                End If

                                If cgalingasinj.ReferenceValue.HasValue Then
                                    tsdInjItem.ReferenceValue_ = cgalingasinj.ReferenceValue.Value
                                Else
                                    tsdInjItem.ReferenceValue_ = Nothing
                                End If

                                tsdLinSumItem.LinearityInjectionData.Add(tsdInjItem)
                            Next cgalingasinjindex
                            tsdLin.AddLinearityGasSummary_(tsdLinSumItem)
                        End If
                    Next cgalingaslvl

                    ' Each bottle becomes one ProtocolGasData entry, in bottle order. A bottle
                    ' whose level is not Low, Mid or High keeps the default GasLevelCode.
                    If (cgalin.Bottles_Count > 0) Then
                        For iCurrentCGALinBottleIndex As Integer = 0 To cgalin.Bottles_Count - 1
                            Dim cgalinbottle As CGALinProtocolGasWrapper = cgalin.Bottles_Item(iCurrentCGALinBottleIndex)
                            tsdGasItem = New ProtocolGasData
                            Select Case cgalinbottle.GasLevelCode
                                Case CGALinGasLevelEnum.Low
                                    tsdGasItem.GasLevelCode = GasLevelCodeType.CAL_L
                                Case CGALinGasLevelEnum.Mid
                                    tsdGasItem.GasLevelCode = GasLevelCodeType.CAL_M
                                Case CGALinGasLevelEnum.High
                                    tsdGasItem.GasLevelCode = GasLevelCodeType.CAL_H
                            End Select
                            ' Cylinder IDs go through the same FixCylinderID cleanup, and vendor
                            ' IDs the same trim and upper-casing, as on the Access path.
                            tsdGasItem.CylinderIdentifier = CylinderIDUtilities.FixCylinderID(cgalinbottle.CylinderID.Trim)
                            tsdGasItem.VendorIdentifier = cgalinbottle.VendorID.Trim.ToUpper
                            If (cgalinbottle.ExpirationDate.HasValue) Then
                                tsdGasItem.ExpirationDate_ = cgalinbottle.ExpirationDate.Value
                            Else
                                tsdGasItem.ExpirationDate_ = Nothing
                            End If
                            Dim sGasCode As String = cgalinbottle.GasTypeCode.Trim
                            ' The legacy gas-code conversion and normalization match the Access
                            ' path, so both back ends produce the same gas type codes.
                            If GasTypeCodeUtilities.IsLegacyGasCode(sGasCode) AndAlso _
                             System.Enum.IsDefined(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), sGasCode) Then
                                Dim lgtce As GasTypeCodeUtilities.LegacyGasTypeCodesEnum = System.Enum.Parse(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), sGasCode)
                                sGasCode = GasTypeCodeUtilities.ConvertLegacyCode(lgtce)
                                MessageRaising.RaiseMessage(SeverityLevel.SuccessNotice, "BDI-0502", String.Format("Using gas code '{0}' instead of '{1}'.", sGasCode, lgtce.ToString))
                            End If
                            sGasCode = GasTypeCodeUtilities.NormalizeGasTypeCodeList(sGasCode)
                            tsdGasItem.GasTypeCode = sGasCode
                            tsdLin.ProtocolGasData.Add(tsdGasItem)
                        Next iCurrentCGALinBottleIndex
                    End If

                    Dim liSummaryResult As LinearityFunctions.LinearityInjectionSummaryResult = Nothing
                    Dim liErrorResult As LinearityFunctions.LinearityInjectionErrorResult = Nothing
                    Dim ltsSummaryResult As LinearityFunctions.LinearityTestSummarySummaryResult = Nothing
                    ' The same level and test calculations as on the Access path, done per test
                    ' here; they are skipped when the component was not found in the plan, leaving
                    ' PS or PA and no times.
                    If (cgallincomp IsNot Nothing) Then
                        For Each gtLevel As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                            tsdLinSumItem = tsdLin.GetLinearityGasSummary_(gtLevel)
                            If (tsdLinSumItem Is Nothing) Then Continue For
                            liSummaryResult = LinearityFunctions.CalculateInjectionSummary(tsdLinSumItem.LinearityInjectionData)
                            liErrorResult = LinearityFunctions.CalculateInjectionErrors(cgallincomp.ComponentTypeCode, liSummaryResult.ReferenceMean, liSummaryResult.MeasuredMean)
                            tsdLinSumItem.MeanMeasuredValue_ = liSummaryResult.MeasuredMean
                            tsdLinSumItem.MeanReferenceValue_ = liSummaryResult.ReferenceMean
                            If (liErrorResult.PassesAPS = True) And (liErrorResult.PassesLE = False) Then
                                tsdLinSumItem.APSIndicator = IndicatorType.Y
                                Select Case cgallincomp.ComponentTypeCode
                                    Case XmlMonPlan.ComponentTypeCodeType.CO2, XmlMonPlan.ComponentTypeCodeType.O2
                                        tsdLinSumItem.PercentError = String.Format("{0:F1}", liErrorResult.AbsoluteError.Value)
                                    Case XmlMonPlan.ComponentTypeCodeType.NOX, XmlMonPlan.ComponentTypeCodeType.SO2
                                        tsdLinSumItem.PercentError = String.Format("{0:F0}", liErrorResult.AbsoluteError.Value)
                                    Case Else
                                        tsdLinSumItem.PercentError_ = liErrorResult.AbsoluteError
                                End Select
                            Else
                                tsdLinSumItem.APSIndicator = IndicatorType.N
                                tsdLinSumItem.PercentError_ = liErrorResult.RelativeError
                            End If
                        Next gtLevel
                        ltsSummaryResult = LinearityFunctions.CalculateTestSummarySummary(cgallincomp.ComponentTypeCode, tsdLin.Items)
                        If tsdLin.TestResultCode = TestSummaryTestResultCodeType.PA Then
                            tsdLin.BeginDateTime_ = ltsSummaryResult.MinimumTime
                            tsdLin.EndDateTime_ = ltsSummaryResult.MaximumTime
                        Else
                            tsdLin.TestResultCode = ltsSummaryResult.Result
                            tsdLin.BeginDateTime_ = ltsSummaryResult.MinimumTime
                            tsdLin.EndDateTime_ = ltsSummaryResult.MaximumTime
                        End If
                    End If

                    ' Every wrapper produces a test in the list, even when its unit or component
                    ' was not resolved.
                    tsdList.Add(tsdLin)
                Next cgalin
            End If

            ' Test numbers are assigned once, after every test has its begin time.
            CalculateTestNumbers(tsdList)
            Return tsdList
        End Function

        ''' <summary>
        ''' Handles tests for PM components through the same interface. The PID filter looks the
        ''' unit ID up with FindStackPipe_ rather than FindUnitStackPipe_, the tests are tied to
        ''' monitoring systems by MID instead of to components, and only QA and DIAG reasons are
        ''' kept.
        ''' </summary>
        Public Shared Function GetACAsForQuarter(ByVal mpMonPlan As MonitoringPlan, ByVal di As DIWrapper, ByVal anyDateInQtr As Date) As List(Of TestSummaryData)
            Dim tsdList As New List(Of TestSummaryData)

            ' PIDs come from the PM ACA list rather than the linearity list, and they pass the
            ' same ORIS-code and plan-membership check as the linearity import.
            Dim iPIDsToSend() As Integer = di.GetListOf75PMACAPIDs
            Dim iPIDsInPlan As New List(Of Integer)
            Dim uspIndexedByPID As New Dictionary(Of Integer, XmlMonPlan.IUnitStackPipe)
            Dim sCompIDsForPlan As New List(Of String)

            If (iPIDsToSend IsNot Nothing) Then
                For iCurrentPIDIndex As Integer = iPIDsToSend.GetLowerBound(0) To iPIDsToSend.GetUpperBound(0)
                    Dim sUSPID As String = di.Utils_GetEDRUnitIDForCedarUnit(iPIDsToSend(iCurrentPIDIndex))
                    Dim sFacilityID As String = di.Utils_GetORISCodeForCedarUnit(iPIDsToSend(iCurrentPIDIndex))
                    If (Not String.IsNullOrEmpty(sUSPID)) Then
                        sUSPID = sUSPID.Trim
                    End If
                    If (Not String.IsNullOrEmpty(sFacilityID)) Then
                        sFacilityID = sFacilityID.Trim
                    End If
                    Dim iFacilityID As Integer
                    If Not Integer.TryParse(sFacilityID, iFacilityID) Then
                        iFacilityID = -1
                    End If
                    Dim uspFound As XmlMonPlan.IUnitStackPipe = mpMonPlan.FindStackPipe_(sUSPID)
                    If (iFacilityID = mpMonPlan.ORISCode_) AndAlso (uspFound IsNot Nothing) Then
                        iPIDsInPlan.Add(iPIDsToSend(iCurrentPIDIndex))
                        uspIndexedByPID.Add(iPIDsToSend(iCurrentPIDIndex), uspFound)
                    End If
                Next iCurrentPIDIndex
            End If

            ' Only PM components are collected as the component filter for the interface query.
            For Each uspThis As XmlMonPlan.IUnitStackPipe In mpMonPlan.UnitsStacksPipes_
                For Each cdall As XmlMonPlan.ComponentData In uspThis.ComponentData
                    Select Case cdall.ComponentTypeCode
                        Case XmlMonPlan.ComponentTypeCodeType.PM
                            If Not (sCompIDsForPlan.Contains(cdall.ComponentID)) Then
                                sCompIDsForPlan.Add(cdall.ComponentID)
                            End If
                        Case Else
                            ' do nothing
                    End Select
                Next
            Next

            Dim lstLinTests As List(Of CGALinRecordWrapper) = _
             di.GetLinearityTestsForBreeze(CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr), CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr), iPIDsInPlan, sCompIDsForPlan)
            If (lstLinTests IsNot Nothing) Then
                Dim tsdLin As TestSummaryData = Nothing

                For Each cgalin As CGALinRecordWrapper In lstLinTests
                    If (cgalin Is Nothing) Then Continue For
                    tsdLin = New TestSummaryData
                    ' The wrapper is kept in Tag as on the linearity path. The span scale is fixed
                    ' at DUAL and the component ID left empty, because these tests are tied to a
                    ' monitoring system instead.
                    tsdLin.Tag = cgalin

                    tsdLin.ComponentID = ""
                    tsdLin.TestDescription = ""
                    tsdLin.Year = ""
                    tsdLin.Quarter = ""
                    tsdLin.SpanScaleCode = SpanScaleCodeType.DUAL
                    tsdLin.TestComment = ""

                    Dim uspThis As XmlMonPlan.IUnitStackPipe = Nothing
                    If (uspIndexedByPID.ContainsKey(cgalin.TestPID)) Then
                        uspThis = uspIndexedByPID.Item(cgalin.TestPID)
                    End If
                    If (uspThis IsNot Nothing) Then
                        tsdLin.USPID = uspThis.ID_
                    Else
                        tsdLin.USPID = ""
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0530", String.Format("Cannot find associated Unit/Stack for PID '{0}' in the specified Monitoring Plan.", cgalin.TestPID))
                    End If

                    ' The monitoring system is looked up by MID on the resolved stack. If it is
                    ' not found, the wrapper's MID is used, or "" when it has none, and a warning
                    ' is raised.
                    Dim cgallinsys As XmlMonPlan.MonitoringSystemData = Nothing
                    If (uspThis IsNot Nothing) Then
                        cgallinsys = uspThis.FindMonSystem_(cgalin.MID)
                    End If
                    If (cgallinsys IsNot Nothing) Then
                        tsdLin.MonitoringSystemID = cgallinsys.MonitoringSystemID
                    Else
                        If Not String.IsNullOrEmpty(cgalin.MID) Then
                            tsdLin.MonitoringSystemID = cgalin.MID
                        Else
                            tsdLin.MonitoringSystemID = ""
                        End If
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0531", String.Format("Cannot find associated MID '{0}' in the specified Monitoring Plan.", cgalin.MID))
                    End If

                    If cgalin.IsAborted Then
                        tsdLin.TestResultCode = TestSummaryTestResultCodeType.PA
                    Else
                        tsdLin.TestResultCode = TestSummaryTestResultCodeType.PS
                    End If

                    If (cgalin.IsGracePeriod) Then
                        tsdLin.GracePeriodIndicator = IndicatorType.Y
                    Else
                        tsdLin.GracePeriodIndicator = IndicatorType.N
                    End If

                    ' Reasons other than QA and DIAGNOSTIC are changed to QA with an Information
                    ' message.
                    Select Case cgalin.ReasonCode
                        Case CGALinTestReasonEnum.QA
                            tsdLin.TestReasonCode = TestReasonCodeType.QA
                        Case CGALinTestReasonEnum.DIAGNOSTIC
                            tsdLin.TestReasonCode = TestReasonCodeType.DIAG
                        Case Else
                            tsdLin.TestReasonCode = TestReasonCodeType.QA
                            MessageRaising.RaiseMessage(SeverityLevel.Information, "BDI-0532", String.Format("Unsupported test reason '{0}' imported for ACA test.  Changed reason to 'QA'.", cgalin.ReasonCode.ToString))
                    End Select

                    For Each cgalingaslvl As CGALinGasLevelEnum In System.Enum.GetValues(GetType(CGALinGasLevelEnum))
                        Dim arrGasInjs() As Integer

                        Select Case cgalingaslvl
                            Case CGALinGasLevelEnum.Low
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case CGALinGasLevelEnum.Mid
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case CGALinGasLevelEnum.High
                                arrGasInjs = cgalin.IndicesForInjections(cgalingaslvl)
                            Case Else
                                arrGasInjs = Nothing
                        End Select
                    Next cgalingaslvl

                    If (cgallinsys IsNot Nothing) Then
                        For Each gtLevel As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                        Next gtLevel
                    End If
                Next cgalin
            End If

            Return tsdList

        End Function

        ''' <summary>
        ''' Saves each LINE test through the back end that matches the current wrapper version. One
        ''' Jet connection is opened for the Access path and shared by every test; any other version
        ''' uses the interface. Because VB's And evaluates both operands, every test is still
        ''' attempted after a failure, and the result is True only if all saves succeed. A Nothing
        ''' list returns True.
        ''' </summary>
        Public Shared Function SaveLinearityUpdates(ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal linearities As List(Of TestSummaryData)) As Boolean
            Dim bReturn As Boolean = True

            Dim cn As System.Data.IDbConnection
            If (di.COMVersion = COMWrapperVersion.AccessDB) Then
                cn = MSJetDB.OpenDB(di.SelectedDahs_DataDBName)
            Else
                cn = Nothing
            End If

            If (linearities IsNot Nothing) Then
                For Each tsdLin As TestSummaryData In linearities
                    ' Nothing entries and non-LINE tests each add a warning and make the overall
                    ' result False.
                    If (tsdLin IsNot Nothing) AndAlso (tsdLin.TestTypeCode = TestTypeCodeType.LINE) Then
                        If (cn Is Nothing) Then
                            bReturn = bReturn And SaveLinearity_OneTest_DIWrapper(mp, tsdLin, di)
                        Else
                            bReturn = bReturn And SaveLinearity_OneTest_AccessDB(mp, tsdLin, cn)
                        End If
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0307", "Cannot save Linearity test data to database, test data is not for a Linearity.")
                        bReturn = False
                    End If
                Next
            End If

            ' The connection is closed only after every test has been processed.
            If (Not cn Is Nothing) Then
                cn.Close()
            End If

            Return bReturn
        End Function
        ''' <summary>
        ''' The single-test overload wraps the test in a one-item list, so a Nothing test yields the
        ''' not-a-Linearity warning and False.
        ''' </summary>
        Public Shared Function SaveLinearityUpdates(ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal linearity As TestSummaryData) As Boolean
            Dim lstTsd As New List(Of TestSummaryData)
            lstTsd.Add(linearity)
            Return SaveLinearityUpdates(mp, di, lstTsd)
        End Function
        ''' <summary>
        ''' Checks run in order: a test is present, it is LINE, its Tag is a positive record ID, and
        ''' its component is in the plan under its USPID. The component is needed to decide how
        ''' AnalyzerScale is written. The CGALin summary row is updated first, and injection rows
        ''' only when that update succeeded.
        ''' </summary>
        Private Shared Function SaveLinearity_OneTest_AccessDB(ByVal mp As MonitoringPlan, ByVal linearity As TestSummaryData, ByVal cn As System.Data.IDbConnection) As Boolean
            Dim bRetVal As Boolean
            Dim bSuccess As Boolean = True
            If (linearity Is Nothing) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0308", "Cannot save Linearity test, no linearity supplied")
                bRetVal = False
            ElseIf (linearity.TestTypeCode <> TestTypeCodeType.LINE) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0309", String.Format("Cannot save Linearity data for test of type '{0}'.", FirstEnumName(linearity.TestTypeCode)))
                bRetVal = False
            ElseIf Not (IsNumeric(linearity.Tag) AndAlso CInt(linearity.Tag) > 0) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0310", String.Format("Cannot find CGA/Lin record ID for test '{0}'.", linearity.TestNumber))
                bRetVal = False
            Else
                Dim uspfound As XmlMonPlan.IUnitStackPipe = mp.FindUnitStackPipe_(linearity.USPID)
                Dim cdfound As ComponentData = Nothing
                If (uspfound IsNot Nothing) Then
                    cdfound = uspfound.FindComponent_(linearity.ComponentID)
                End If
                If (cdfound Is Nothing) Then
                    MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0311", String.Format("Cannot find component '{0}' in monitoring plan.", linearity.ComponentID))
                    bRetVal = False
                Else
                    Dim sSQL As String = AssembleUpdateSummarySQL(linearity, cdfound)
                    If String.IsNullOrEmpty(sSQL) Then
                        bSuccess = False
                    Else
                        bSuccess = MSJetDB.ExecuteNonQuerySQL(cn, sSQL)
                    End If

                    If bSuccess Then
                        ' Items is expected to hold only gas-level summaries; any other item fails
                        ' the save for this test.
                        For Each gs As Object In linearity.Items
                            Dim tsdGas As LinearitySummaryData = TryCast(gs, LinearitySummaryData)
                            If (tsdGas IsNot Nothing) Then
                                For Each inj As LinearityInjectionData In tsdGas.LinearityInjectionData
                                    ' Injection Tags must also be positive CGALinGasInj record
                                    ' IDs. A bad Tag is reported and marks the test failed.
                                    If Not (IsNumeric(inj.Tag) AndAlso CInt(inj.Tag) > 0) Then
                                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0312", String.Format("Cannot find CGA/Lin injection record ID for test '{0}'.", linearity.TestNumber))
                                        sSQL = Nothing
                                    Else
                                        sSQL = AssembleUpdateInjectionSQL(inj)
                                    End If
                                    If String.IsNullOrEmpty(sSQL) Then
                                        bSuccess = False
                                    Else
                                        ' AndAlso stops running UPDATEs for this test after the
                                        ' first failure, although tag errors are still reported.
                                        ' Updates already executed are not undone here.
                                        bSuccess = bSuccess AndAlso MSJetDB.ExecuteNonQuerySQL(cn, sSQL)
                                    End If
                                Next
                            Else
                                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0313", String.Format("Linearity test '{0}' contains data that is not a gas summary item.", linearity.TestNumber))
                                bSuccess = False
                            End If
                        Next
                    End If
                    bRetVal = bSuccess
                End If
            End If
            Return bRetVal
        End Function

        ''' <summary>
        ''' Copies edited values back onto the wrapper held in Tag, then hands that wrapper to
        ''' di.SaveCGALin, whose result becomes this method's result. Only injections and bottles
        ''' that already exist on the wrapper are written; nothing is added to or removed from it.
        ''' </summary>
        Private Shared Function SaveLinearity_OneTest_DIWrapper(ByVal mp As MonitoringPlan, ByVal linearity As TestSummaryData, ByVal di As DIWrapper) As Boolean
            Dim bRetVal As Boolean
            If (linearity Is Nothing) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0498", "Cannot save Linearity test, no linearity supplied")
                bRetVal = False
            ElseIf (linearity.TestTypeCode <> TestTypeCodeType.LINE) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0499", String.Format("Cannot save Linearity data for test of type '{0}'.", FirstEnumName(linearity.TestTypeCode)))
                bRetVal = False
            Else
                Dim cgalin As CGALinRecordWrapper = TryCast(linearity.Tag, CGALinRecordWrapper)
                If (cgalin Is Nothing) Then
                    MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0500", String.Format("Cannot type cast CGA/Lin data to save test '{0}'.", linearity.TestNumber))
                    bRetVal = False
                Else
                    'populate abort
                    If linearity.TestResultCode = TestSummaryTestResultCodeType.PA Then
                        ' The abort flag is set straight from the result code: only PA counts as
                        ' aborted.
                        cgalin.IsAborted = True
                    Else
                        cgalin.IsAborted = False
                    End If

                    'populate grace
                    If linearity.GracePeriodIndicator = IndicatorType.Y Then
                        cgalin.IsGracePeriod = True
                    Else
                        cgalin.IsGracePeriod = False
                    End If

                    'reason code
                    Select Case linearity.TestReasonCode
                        ' RECERT, QA, INITIAL and DIAG map back one-to-one; any other reason code,
                        ' such as Missing, is saved as UNKNOWN.
                        Case TestReasonCodeType.QA
                            cgalin.ReasonCode = CGALinTestReasonEnum.QA
                        Case TestReasonCodeType.INITIAL
                            cgalin.ReasonCode = CGALinTestReasonEnum.INITIAL
                        Case TestReasonCodeType.DIAG
                            cgalin.ReasonCode = CGALinTestReasonEnum.DIAGNOSTIC
                        Case TestReasonCodeType.RECERT
                            cgalin.ReasonCode = CGALinTestReasonEnum.RECERT
                        Case Else
                            cgalin.ReasonCode = CGALinTestReasonEnum.UNKNOWN
                    End Select

                    ' range code, only changed when the analyzer is not dual range
                    Select Case linearity.SpanScaleCode
                        ' A wrapper marked Dual keeps Dual whatever the span scale says, and a
                        ' DUAL span scale leaves the wrapper's code unchanged.
                        Case SpanScaleCodeType.H
                            If cgalin.AnalyzerSpanScaleCode <> CGALinAnalyzerScaleEnum.Dual Then _
                             cgalin.AnalyzerSpanScaleCode = CGALinAnalyzerScaleEnum.High
                        Case SpanScaleCodeType.L
                            If cgalin.AnalyzerSpanScaleCode <> CGALinAnalyzerScaleEnum.Dual Then _
                             cgalin.AnalyzerSpanScaleCode = CGALinAnalyzerScaleEnum.Low
                    End Select

                    'gases & injs
                    For Each gasLevel As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                        ' Injections are matched through their Tag wrappers, so an injection whose
                        ' Tag is not a CGALinInjectionWrapper is skipped. Nothing values clear the
                        ' wrapper's fields.
                        Dim tsdGas As LinearitySummaryData = linearity.GetLinearityGasSummary_(gasLevel)
                        If (tsdGas IsNot Nothing) Then
                            For Each tsdLinInj As LinearityInjectionData In tsdGas.LinearityInjectionData
                                Dim cgalInj As CGALinInjectionWrapper = TryCast(tsdLinInj.Tag, CGALinInjectionWrapper)
                                If (cgalInj IsNot Nothing) Then
                                    If tsdLinInj.ReferenceValue_.HasValue Then
                                        cgalInj.ReferenceValue = tsdLinInj.ReferenceValue_.Value
                                    Else
                                        cgalInj.ReferenceValue = Nothing
                                    End If
                                    If tsdLinInj.MeasuredValue_.HasValue Then
                                        cgalInj.CEMSResponse = tsdLinInj.MeasuredValue_.Value
                                    Else
                                        cgalInj.CEMSResponse = Nothing
                                    End If
                                    If tsdLinInj.InjectionDateTime_.HasValue Then
                                        cgalInj.InjectionTime = tsdLinInj.InjectionDateTime_.Value
                                    Else
                                        cgalInj.InjectionTime = Nothing
                                    End If
                                End If
                            Next
                        End If
                    Next gasLevel

                    'protocol gases, bottles
                    Dim dictGas As New Dictionary(Of CGALinGasLevelEnum, List(Of ProtocolGasData))
                    ' Protocol gas entries are grouped by level in their list order; entries with
                    ' any other level are dropped.
                    dictGas.Add(CGALinGasLevelEnum.Low, New List(Of ProtocolGasData))
                    dictGas.Add(CGALinGasLevelEnum.Mid, New List(Of ProtocolGasData))
                    dictGas.Add(CGALinGasLevelEnum.High, New List(Of ProtocolGasData))
                    For Each tsdGasLoop As ProtocolGasData In linearity.ProtocolGasData
                        Select Case tsdGasLoop.GasLevelCode
                            Case GasLevelCodeType.CAL_L
                                dictGas(CGALinGasLevelEnum.Low).Add(tsdGasLoop)
                            Case GasLevelCodeType.CAL_M
                                dictGas(CGALinGasLevelEnum.Mid).Add(tsdGasLoop)
                            Case GasLevelCodeType.CAL_H
                                dictGas(CGALinGasLevelEnum.High).Add(tsdGasLoop)
                                ' no default case
                        End Select
                    Next tsdGasLoop
                    ' Bottles are paired by position within a level: the bottle at array position
                    ' i takes that level's entry at index i. Extra bottles are cleared, and extra
                    ' entries are not written. For example, Low bottle indices [2, 5] with one
                    ' CAL_L entry fill bottle 2 and blank bottle 5.
                    For Each cgalingaslvl As CGALinGasLevelEnum In System.Enum.GetValues(GetType(CGALinGasLevelEnum))
                        Dim arrBottles() As Integer
                        ' Invalid is skipped because it has no bottle indices to fill.
                        If (cgalingaslvl <> CGALinGasLevelEnum.Invalid) Then
                            arrBottles = cgalin.IndicesForBottles(cgalingaslvl)
                            If (arrBottles IsNot Nothing) AndAlso (IsArray(arrBottles)) AndAlso (arrBottles.GetUpperBound(0) >= arrBottles.GetLowerBound(0)) Then
                                For iBotIndex As Integer = arrBottles.GetLowerBound(0) To arrBottles.GetUpperBound(0)
                                    Dim cgalBot As CGALinProtocolGasWrapper = cgalin.Bottles_Item(arrBottles(iBotIndex))
                                    If (iBotIndex < dictGas(cgalingaslvl).Count) Then
                                        Dim tsdBot As ProtocolGasData = dictGas.Item(cgalingaslvl).Item(iBotIndex)
                                        cgalBot.CylinderID = tsdBot.CylinderIdentifier
                                        cgalBot.VendorID = tsdBot.VendorIdentifier
                                        cgalBot.ExpirationDate = tsdBot.ExpirationDate_
                                        cgalBot.GasTypeCode = tsdBot.GasTypeCode
                                    Else
                                        cgalBot.CylinderID = ""
                                        cgalBot.VendorID = ""
                                        cgalBot.ExpirationDate = Nothing
                                        cgalBot.GasTypeCode = ""
                                    End If
                                Next iBotIndex
                            End If
                        End If
                    Next cgalingaslvl
                    ' Clearing only releases the local grouping lists; the wrappers have already
                    ' been updated.
                    For Each lst As List(Of ProtocolGasData) In dictGas.Values
                        lst.Clear()
                    Next lst
                    dictGas.Clear()

                    ' The wrapper in Tag has been changed in place above, so saving it sends every
                    ' edit made in this method.
                    bRetVal = di.SaveCGALin(CType(linearity.Tag, CGALinRecordWrapper))
                End If
            End If
            Return bRetVal
        End Function

#Region "access database functions"
        ' accessory functions for AccessDB versions of data retrieval work


        Private Shared Function AssembleRetrieveSQL(ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal anyDateInQtr As Date) As String
            'grace is 1/0, Reasons has bad values for a good test

            'SELECT * FROM CGALin INNER JOIN CGALinGasInj ON CGALin.RecordID = CGALinGasInj.CGALinRecID 
            'WHERE 
            '  (CGALin.TStamp Between #{StartDate}# And #{EndDate}#) 
            '  AND (CGALin.CompID IN ({COMPIDs})) 
            '  AND (CGALin.CGALinPID IN ({PIDs})) 
            '  AND ((CGALin.Reasons IS NULL) OR (NOT CGALin.Reasons IN ("AL","OF")))
            'ORDER BY CGALin.RecordID, CGALinGasInj.GasLevel, CGALin.TStamp, CGALinGasInj.TStamp;


            Dim iPIDsToSend() As Integer = di.GetListOf75LinearityPIDs
            ' Returns Nothing when there is no PID list, no listed PID matches the plan, or the plan
            ' has no SO2, NOX, CO2 or O2 component; the caller then returns an empty list without
            ' opening the database. The
            ' commented query above is the template for the string built at the end.
            If (iPIDsToSend Is Nothing) Then
                ' No query can be built without the PID list.
                Return Nothing
            End If

            ' Component IDs become single-quoted Jet literals with embedded single quotes doubled,
            ' and a Nothing ID becomes ''. For example, A'1 becomes 'A''1'. The flag puts a comma
            ' before every literal after the first. Repeated IDs may appear, which an IN list
            ' tolerates.
            Dim strCIDs As New System.Text.StringBuilder
            Dim bFoundAnyCIDs As Boolean = False
            For Each uspNext As XmlMonPlan.IUnitStackPipe In mp.UnitsStacksPipes_
                For Each cdThis As XmlMonPlan.ComponentData In uspNext.ComponentData
                    Select Case cdThis.ComponentTypeCode
                        Case XmlMonPlan.ComponentTypeCodeType.SO2, XmlMonPlan.ComponentTypeCodeType.NOX, _
                         XmlMonPlan.ComponentTypeCodeType.CO2, XmlMonPlan.ComponentTypeCodeType.O2
                            If (bFoundAnyCIDs) Then
                                strCIDs.Append(","c)
                            End If
                            strCIDs.Append(String.Format("'{0}'", If(cdThis.ComponentID, "").Replace("'", "''")))
                            bFoundAnyCIDs = True
                        Case Else
                            ' do nothing
                    End Select
                Next cdThis
            Next uspNext
            If Not (bFoundAnyCIDs) Then
                Return Nothing
            End If

            Dim strPIDs As New System.Text.StringBuilder
            Dim bFoundCheckedValue As Boolean = False
            ' Same rule as the interface path: a PID is listed only when its ORIS code matches the
            ' plan and its unit is in the plan.
            For loopCheckFacPID As Integer = iPIDsToSend.GetLowerBound(0) To iPIDsToSend.GetUpperBound(0)
                Dim sUSPID As String = di.Utils_GetEDRUnitIDForCedarUnit(iPIDsToSend(loopCheckFacPID))
                Dim sFacilityID As String = di.Utils_GetORISCodeForCedarUnit(iPIDsToSend(loopCheckFacPID))
                If (Not String.IsNullOrEmpty(sUSPID)) Then
                    sUSPID = sUSPID.Trim
                End If
                If (Not String.IsNullOrEmpty(sFacilityID)) Then
                    sFacilityID = sFacilityID.Trim
                End If
                Dim iFacilityID As Integer
                If Not Integer.TryParse(sFacilityID, iFacilityID) Then
                    iFacilityID = -1
                End If

                If (iFacilityID = mp.ORISCode_) AndAlso (mp.FindUnitStackPipe_(sUSPID) IsNot Nothing) Then
                    If (bFoundCheckedValue) Then
                        strPIDs.Append(",")
                    End If
                    strPIDs.Append(iPIDsToSend(loopCheckFacPID))
                    bFoundCheckedValue = True
                End If
            Next
            If Not (bFoundCheckedValue) Then
                Return Nothing
            End If

            ' The start is written as a date only, meaning midnight, and the end includes hours
            ' and minutes; Between makes both ends inclusive. InvariantCulture keeps '/' as the
            ' date separator in the # literals. Null reasons are kept by an explicit IS NULL,
            ' because NOT IN on a null value is not true in SQL. The ORDER BY is what the import's
            ' grouping loop relies on.
            Return String.Format("SELECT * FROM CGALin INNER JOIN CGALinGasInj ON CGALin.RecordID = CGALinGasInj.CGALinRecID WHERE " & _
             "(CGALin.TStamp Between #{0}# And #{1}#) AND (CGALin.CompID IN ({2})) AND (CGALin.CGALinPID IN ({3})) AND ((CGALin.Reasons IS NULL) OR (NOT CGALin.Reasons IN (""AL"",""OF""))) " & _
             "ORDER BY CGALin.RecordID, CGALinGasInj.GasLevel, CGALin.TStamp, CGALinGasInj.TStamp;", _
             CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr).ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture), CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr).ToString("yyyy/MM/dd HH:mm", System.Globalization.CultureInfo.InvariantCulture), strCIDs.ToString, strPIDs.ToString)
        End Function

        ''' <summary>
        ''' String values in the UPDATE statements are wrapped in double quotes, so embedded double
        ''' quotes are doubled; for example, 5"A becomes 5""A. Nothing or empty input gives "".
        ''' </summary>
        Private Shared Function EscapeSQLText(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return ""
            End If
            Return value.Replace("""", """""")
        End Function

        ''' <summary>
        ''' Builds one UPDATE for the CGALin row named by the test's Tag, rewriting component,
        ''' scale, reasons, date, abort flag and all cylinder columns. It returns Nothing, with a
        ''' message, for a non-LINE test or a record ID below 1.
        ''' </summary>
        Private Shared Function AssembleUpdateSummarySQL(ByVal tsd As TestSummaryData, ByVal cd As ComponentData) As String
            Dim strSQL As String = Nothing
            Dim iLinRecID As Integer

            If (tsd Is Nothing) OrElse (tsd.TestTypeCode <> TestTypeCodeType.LINE) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0314", "Cannot create update query for saving Linearity changes for a non-Linearity type test.")
                Return strSQL
            End If

            ' A non-numeric Tag becomes -9999 so that the check below rejects it and the message
            ' shows that value.
            If Not (IsNumeric(tsd.Tag)) Then
                iLinRecID = -9999
            Else
                iLinRecID = CInt(tsd.Tag)
            End If

            If iLinRecID < 1 Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0315", String.Format("Invalid CGA/Linearity table Record ID of {0}, cannot create update query.", iLinRecID))
                Return strSQL
            End If

            Dim strCID As String = tsd.ComponentID

            ' Reverses the import mapping, using the plan range at BeginDateTime_ (or at
            ' DateTime.MinValue when unset). A DUAL range writes 3 for H, 1 for L, or NULL for
            ' DUAL; an H or L range writes 0. For example, a plan range of H with span H writes 0,
            ' which re-imports as H. No range found, or any other range code, writes NULL.
            Dim iAnalScale As Nullable(Of Integer)      '  No record scale
            If (cd IsNot Nothing) Then
                Dim arFound As AnalyzerRangeData = cd.FindAnalyzerRange_(tsd.BeginDateTime_.GetValueOrDefault)
                If (arFound IsNot Nothing) Then
                    Select Case arFound.AnalyzerRangeCode
                        Case AnalyzerRangeCodeType.DUAL
                            Select Case tsd.SpanScaleCode
                                Case SpanScaleCodeType.H
                                    iAnalScale = 3
                                Case SpanScaleCodeType.L
                                    iAnalScale = 1
                                Case SpanScaleCodeType.DUAL
                                    iAnalScale = Nothing    ' flag case, no scale imported.
                            End Select
                        Case AnalyzerRangeCodeType.H, AnalyzerRangeCodeType.L
                            iAnalScale = 0
                    End Select
                Else
                    iAnalScale = Nothing
                End If
            Else
                ' Without component data, the scale is taken from the span code alone, and 0 is
                ' never written.
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0316", String.Format("Component data not supplied, cannot determine single/dual range status of analyzer for CID '{0}'.", tsd.ComponentID))
                Select Case tsd.SpanScaleCode
                    Case SpanScaleCodeType.H
                        iAnalScale = 3
                    Case SpanScaleCodeType.L
                        iAnalScale = 1
                    Case SpanScaleCodeType.DUAL
                        iAnalScale = Nothing
                End Select
            End If

            ' Only the date part of the begin time is stored in CGALin.TStamp; the import adds
            ' back hours from the injection stamps.
            Dim tLinStartTime As Nullable(Of Date)
            tLinStartTime = tsd.BeginDateTime_
            If tLinStartTime.HasValue Then
                tLinStartTime = tLinStartTime.Value.Date
            End If

            ' Reason letters are the reverse of the import table: QA becomes Q, or G with grace;
            ' RECERT becomes R, or RG with grace; DIAG becomes D; INITIAL becomes C. Grace is
            ' ignored for DIAG and INITIAL, and Missing or any other code writes an empty string
            ' rather than NULL. For example, QA with grace Y is saved as G and re-imports as QA
            ' with grace Y.
            Dim strReasons As String
            If tsd.TestReasonCode <> TestReasonCodeType.Missing Then
                Dim bIsGrace As Boolean
                If tsd.GracePeriodIndicator = IndicatorType.Y Then
                    bIsGrace = True
                Else
                    bIsGrace = False
                End If
                Select Case tsd.TestReasonCode
                    Case TestReasonCodeType.QA
                        If Not (bIsGrace) Then
                            strReasons = "Q"
                        Else
                            strReasons = "G"
                        End If
                    Case TestReasonCodeType.DIAG
                        strReasons = "D"
                    Case TestReasonCodeType.INITIAL
                        strReasons = "C"
                    Case TestReasonCodeType.RECERT
                        If Not (bIsGrace) Then
                            strReasons = "R"
                        Else
                            strReasons = "RG"
                        End If
                    Case TestReasonCodeType.Missing
                        strReasons = ""
                    Case Else
                        strReasons = ""
                End Select
            Else
                strReasons = ""
            End If

            Dim bIsAborted As Boolean
            If (tsd.TestResultCode = TestSummaryTestResultCodeType.PA) Then
                bIsAborted = True
            Else
                bIsAborted = False
            End If

            Dim htGasData As New Dictionary(Of GasLevelCodeType, String)
            Dim htCylinderData As New Dictionary(Of GasLevelCodeType, String)
            Dim htGasCodes As New Dictionary(Of GasLevelCodeType, String)
            Dim htExpirationDates As New Dictionary(Of GasLevelCodeType, Nullable(Of Date))

            ' Only the first protocol gas entry for each level is used; later duplicates for the
            ' same level are ignored.
            If (tsd.ProtocolGasData IsNot Nothing) Then
                For Each pgpNext As ProtocolGasData In tsd.ProtocolGasData
                    If Not (htGasData.ContainsKey(pgpNext.GasLevelCode)) Then
                        htGasData.Add(pgpNext.GasLevelCode, pgpNext.VendorIdentifier)
                    End If
                    If Not (htCylinderData.ContainsKey(pgpNext.GasLevelCode)) Then
                        htCylinderData.Add(pgpNext.GasLevelCode, pgpNext.CylinderIdentifier)
                    End If
                    If Not (htExpirationDates.ContainsKey(pgpNext.GasLevelCode)) Then
                        htExpirationDates.Add(pgpNext.GasLevelCode, pgpNext.ExpirationDate_)
                    End If
                    If Not (htGasCodes.ContainsKey(pgpNext.GasLevelCode)) Then
                        htGasCodes.Add(pgpNext.GasLevelCode, pgpNext.GasTypeCode)
                    End If
                Next
            End If

            strSQL = "UPDATE CGALin SET "
            strSQL &= "[CGALin].[CompID] = "
            strSQL &= """" & EscapeSQLText(strCID) & """, "
            strSQL &= "[CGALin].[AnalyzerScale] = "
            If iAnalScale.HasValue Then
                strSQL &= iAnalScale.ToString & ", "
            Else
                strSQL &= "NULL, "
            End If
            strSQL &= "[CGALin].[Reasons] = "
            strSQL &= """" & strReasons & """, "
            strSQL &= "[CGALin].[TStamp] = "
            If (tLinStartTime.HasValue) Then
                ' In "yyyy\/MM\/dd" the backslash makes '/' a literal slash rather than the
                ' culture's date separator.
                strSQL &= "#" & tLinStartTime.Value.ToString("yyyy\/MM\/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#, "
            Else
                strSQL &= "NULL, "
            End If
            strSQL &= "[CGALin].[IsAborted] = "
            If bIsAborted Then
                strSQL &= "TRUE, "
            Else
                strSQL &= "FALSE, "
            End If

            ' Four SET items are appended for each level: vendor, cylinder, gas code and
            ' expiration date. The column name is chosen by the level's L, M or H suffix, and an
            ' empty or missing value writes NULL.
            For Each lvl As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
                'write out bits for: VendorID, CylinderID, GasCodeType, ExpirationDate.
                Dim strBacking As String = ""
                Dim dtmBacking As New Nullable(Of Date)
                If (htGasData.ContainsKey(lvl)) AndAlso Not String.IsNullOrEmpty(htGasData.Item(lvl)) Then
                    strBacking = htGasData.Item(lvl)
                Else
                    strBacking = ""
                End If

                Select Case lvl
                    Case GasLevelCodeType.CAL_L
                        strSQL &= "[CGALin].[CylVendIDL] = "
                    Case GasLevelCodeType.CAL_M
                        strSQL &= "[CGALin].[CylVendIDM] = "
                    Case GasLevelCodeType.CAL_H
                        strSQL &= "[CGALin].[CylVendIDH] = "
                End Select
                If (strBacking <> "") Then
                    strSQL &= """" & EscapeSQLText(strBacking) & """, "
                Else
                    strSQL &= "NULL, "
                End If

                If (htCylinderData.ContainsKey(lvl)) AndAlso Not String.IsNullOrEmpty(htCylinderData.Item(lvl)) Then
                    strBacking = htCylinderData.Item(lvl)
                Else
                    strBacking = ""
                End If

                Select Case lvl
                    Case GasLevelCodeType.CAL_L
                        strSQL &= "[CGALin].[CylIDL] = "
                    Case GasLevelCodeType.CAL_M
                        strSQL &= "[CGALin].[CylIDM] = "
                    Case GasLevelCodeType.CAL_H
                        strSQL &= "[CGALin].[CylIDH] = "
                End Select
                If (strBacking <> "") Then
                    strSQL &= """" & EscapeSQLText(strBacking) & """, "
                Else
                    strSQL &= "NULL, "
                End If

                If (htGasCodes.ContainsKey(lvl)) AndAlso Not String.IsNullOrEmpty(htGasCodes.Item(lvl)) Then
                    strBacking = htGasCodes.Item(lvl).ToString
                Else
                    strBacking = ""
                End If

                Select Case lvl
                    Case GasLevelCodeType.CAL_L
                        strSQL &= "[CGALin].[CylGasCodeL] = "
                    Case GasLevelCodeType.CAL_M
                        strSQL &= "[CGALin].[CylGasCodeM] = "
                    Case GasLevelCodeType.CAL_H
                        strSQL &= "[CGALin].[CylGasCodeH] = "
                End Select
                If (strBacking <> "") Then
                    strSQL &= """" & EscapeSQLText(strBacking) & """, "
                Else
                    strSQL &= "NULL, "
                End If

                If (htExpirationDates.ContainsKey(lvl)) Then
                    dtmBacking = htExpirationDates.Item(lvl)
                Else
                    strBacking = Nothing
                End If

                Select Case lvl
                    Case GasLevelCodeType.CAL_L
                        strSQL &= "[CGALin].[CylLowExpDate] = "
                    Case GasLevelCodeType.CAL_M
                        strSQL &= "[CGALin].[CylMidExpDate] = "
                    Case GasLevelCodeType.CAL_H
                        strSQL &= "[CGALin].[CylHighExpDate] = "
                End Select
                If (dtmBacking.HasValue) Then
                    strSQL &= "#" & dtmBacking.Value.ToString("yyyy\/MM\/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#, "
                Else
                    strSQL &= "NULL, "
                End If
            Next

            ' Removes the trailing comma left by the last SET item, so the WHERE clause follows a
            ' valid list.
            If (strSQL.EndsWith(", ")) Then
                strSQL = strSQL.Substring(0, strSQL.Length - 2)
                strSQL &= " "
            End If

            strSQL &= "WHERE ([CGALin].[RecordID] = "
            strSQL &= iLinRecID.ToString & ");"

            Return strSQL
        End Function
        ''' <summary>
        ''' Builds the UPDATE for one CGALinGasInj row named by the injection's Tag; a missing
        ''' injection or a record ID below 1 returns Nothing with a message. Time, response and
        ''' reference are written in full, with NULL for missing values.
        ''' </summary>
        Private Shared Function AssembleUpdateInjectionSQL(ByVal inj As LinearityInjectionData) As String
            Dim strSQL As String = Nothing
            Dim iLinInjRecID As Integer
            If (inj Is Nothing) Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMajor, "BDI-0317", "Cannot create update query for saving Linearity injection changes.")
                Return strSQL
            ElseIf Not (IsNumeric(inj.Tag)) Then
                iLinInjRecID = -9999
            Else
                iLinInjRecID = CInt(inj.Tag)
            End If

            If iLinInjRecID < 1 Then
                MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0318", String.Format("Invalid CGA/Linearity Injection table Record ID of {0}, cannot create update query.", iLinInjRecID))
                Return strSQL
            End If

            Dim dtmInjTime As Nullable(Of Date) = inj.InjectionDateTime_
            Dim dblInjResponse As Nullable(Of Decimal) = inj.MeasuredValue_
            Dim dblInjReference As Nullable(Of Decimal) = inj.ReferenceValue_

            strSQL = "UPDATE CGALinGasInj SET "
            strSQL &= "[CGALinGasInj].[TStamp] = "
            If dtmInjTime.HasValue Then
                strSQL &= "#" & dtmInjTime.Value.ToString("yyyy\/MM\/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#, "
            Else
                strSQL &= "NULL, "
            End If
            strSQL &= "[CGALinGasInj].[CEMSResponse] = "
            If dblInjResponse.HasValue Then
                ' Decimals are written with InvariantCulture so that the decimal separator is
                ' always '.' in the SQL text.
                strSQL &= dblInjResponse.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
            Else
                strSQL &= "NULL, "
            End If
            strSQL &= "[CGALinGasInj].[RefVal] = "
            If dblInjReference.HasValue Then
                strSQL &= dblInjReference.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
            Else
                strSQL &= "NULL "
            End If
            strSQL &= "WHERE ([CGALinGasInj].[RecordID] = "
            strSQL &= iLinInjRecID.ToString & ");"

            Return strSQL
        End Function


        ''' <summary>
        ''' Holds one joined query row. Each constant is the column name read by
        ''' ReadLinearityRecord. Names are table-qualified where both tables have the column
        ''' (RecordID, TStamp). The record IDs default to -1 so that an unread ID can be detected.
        ''' </summary>
        Private Class QueryResultData

            ' from DBValues
            Friend Const RecIDIndex As String = "CGALin.RecordID"
            Friend CGALinRecordID As Integer = -1

            Friend Const CGALinPIDIndex As String = "CGALinPID"
            Friend CGALinPID As Nullable(Of Integer) = Nothing

            Friend Const LinDateIndex As String = "CGALin.TStamp"
            Friend CGALinTStamp As Nullable(Of Date) = Nothing

            Friend Const AnalScaleIndex As String = "AnalyzerScale"
            Friend AnalyzerScale As Nullable(Of Integer) = Nothing

            Friend Const IsAbortedIndex As String = "IsAborted"
            Friend IsAborted As Boolean = False

            Friend Const ReasonsIndex As String = "Reasons"
            Friend Reasons As String = ""

            Friend Const CIDIndex As String = "CompID"
            Friend CompID As String = ""

            Friend Const InjRecID As String = "CGALinGasInj.RecordID"
            Friend CGALinGasInjRecordID As Integer = -1

            Friend Const LinInjTimeIndex As String = "CGALinGasInj.TStamp"
            Friend CGALinGasInjTStamp As Nullable(Of Date) = Nothing

            Friend Const GasLevelIndex As String = "GasLevel"
            Friend GasLevel As Nullable(Of Integer) = Nothing

            Friend Const RefValIndex As String = "RefVal"
            Friend RefVal As Nullable(Of Decimal) = Nothing

            Friend Const MeasValIndex As String = "CEMSResponse"
            Friend CEMSResponse As Nullable(Of Decimal) = Nothing

            ' from HM Values
            Friend Const VendorID_LowGas_Index As String = "CylVendIDL"
            ''' <summary>
            ''' The cylinder values are stored per gas level in dictionaries. VendorID and
            ''' CylinderID read as "" for a level never set, while ExpirationDate and GasCode read
            ''' as Nothing.
            ''' </summary>
            Friend Const VendorID_MidGas_Index As String = "CylVendIDM"
            Friend Const VendorID_HighGas_Index As String = "CylVendIDH"
            Private mVendorIDs As New Dictionary(Of GasLevelCodeType, String)
            ''' <summary>
            ''' Default property, so qrd(lvl) returns the vendor ID for that level.
            ''' </summary>
            Default Friend Property VendorID(ByVal lvl As GasLevelCodeType) As String
                Get
                    If (mVendorIDs.ContainsKey(lvl)) Then
                        Return mVendorIDs.Item(lvl)
                    Else
                        Return ""
                    End If
                End Get
                Set(ByVal value As String)
                    mVendorIDs.Item(lvl) = value
                End Set
            End Property

            Friend Const CylinderID_LowGas_Index As String = "CylIDL"
            Friend Const CylinderID_MidGas_Index As String = "CylIDM"
            Friend Const CylinderID_HighGas_Index As String = "CylIDH"
            Private mCylinderIDs As New Dictionary(Of GasLevelCodeType, String)
            Friend Property CylinderID(ByVal lvl As GasLevelCodeType) As String
                Get
                    If (mCylinderIDs.ContainsKey(lvl)) Then
                        Return mCylinderIDs.Item(lvl)
                    Else
                        Return ""
                    End If
                End Get
                Set(ByVal value As String)
                    mCylinderIDs.Item(lvl) = value
                End Set
            End Property

            Friend Const Expiration_LowGas_Index As String = "CylLowExpDate"
            Friend Const Expiration_MidGas_Index As String = "CylMidExpDate"
            Friend Const Expiration_HighGas_Index As String = "CylHighExpDate"
            Private mExpirations As New Dictionary(Of GasLevelCodeType, Nullable(Of Date))
            Friend Property ExpirationDate(ByVal lvl As GasLevelCodeType) As Nullable(Of Date)
                Get
                    If (mExpirations.ContainsKey(lvl)) Then
                        Return mExpirations.Item(lvl)
                    Else
                        Return Nothing
                    End If
                End Get
                Set(ByVal value As Nullable(Of Date))
                    mExpirations.Item(lvl) = value
                End Set
            End Property

            Friend Const GasCode_LowGas_Index As String = "CylGasCodeL"
            Friend Const GasCode_MidGas_Index As String = "CylGasCodeM"
            Friend Const GasCode_HighGas_Index As String = "CylGasCodeH"
            Private mGasCodes As New Dictionary(Of GasLevelCodeType, String)
            ''' <summary>
            ''' Unlike the vendor and cylinder properties, a missing level returns Nothing, which
            ''' the import turns into "" before matching gas codes.
            ''' </summary>
            Friend Property GasCode(ByVal lvl As GasLevelCodeType) As String
                Get
                    If (mGasCodes.ContainsKey(lvl)) Then
                        Return mGasCodes.Item(lvl)
                    Else
                        Return Nothing
                    End If

                End Get
                Set(ByVal value As String)
                    mGasCodes.Item(lvl) = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Reads one joined row into a new QueryResultData passed back through qrd. Required fields
        ''' are read first, so a failure before the CGALin record ID is set gives Nothing. A later
        ''' failure keeps the values read so far, leaves the rest at their defaults and raises
        ''' BDI-0320.
        ''' </summary>
        Private Shared Function ReadLinearityRecord(ByVal dr As System.Data.IDataReader, ByRef qrd As QueryResultData) As Boolean
            Dim bRetVal As Boolean = True
            Dim iIndex As Integer = 0

            ' IDataReader has no TryGetValue method.
            ' GetOrdinal() throws exceptions if the field is missing, so for legacy fields it must be wrapped
            ' in exception handling.

            qrd = New QueryResultData
            Try
                With qrd
                    ' CInt on a DBNull or a missing column throws, which reaches the outer Catch
                    ' while the record ID is still -1, so the row is discarded.
                    .CGALinRecordID = CInt(dr.Item(QueryResultData.RecIDIndex))         'Required: Int32
                    ' If only this read fails, the record is kept with an injection ID of -1,
                    ' which AssembleUpdateInjectionSQL later refuses to save.
                    .CGALinGasInjRecordID = CInt(dr.Item(QueryResultData.InjRecID))         'Required: Int32

                    iIndex = dr.GetOrdinal(QueryResultData.CGALinPIDIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .CGALinPID = CInt(dr.Item(iIndex))
                    Else
                        .CGALinPID = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.LinDateIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .CGALinTStamp = CDate(dr.Item(iIndex))
                    Else
                        .CGALinTStamp = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.AnalScaleIndex)       ' 0/Nothing - Dual 1 - low 3 - high
                    If Not dr.IsDBNull(iIndex) Then
                        .AnalyzerScale = CInt(dr.Item(iIndex))
                    Else
                        .AnalyzerScale = Nothing
                    End If
                    ' CBool turns 0 into False and any other number into True; a null value throws
                    ' and ends the read for this row.
                    .IsAborted = CBool(dr.Item(QueryResultData.IsAbortedIndex))       '0,1

                    iIndex = dr.GetOrdinal(QueryResultData.ReasonsIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .Reasons = CStr(dr.Item(iIndex))
                    Else
                        ' A null reason is kept as Nothing, which the import treats as unknown and
                        ' changes to QA.
                        .Reasons = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.CIDIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .CompID = CStr(dr.Item(iIndex))
                    Else
                        .CompID = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.LinInjTimeIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .CGALinGasInjTStamp = CDate(dr.Item(iIndex))
                    Else
                        .CGALinGasInjTStamp = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.GasLevelIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .GasLevel = CInt(dr.Item(iIndex))
                    Else
                        .GasLevel = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.RefValIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .RefVal = CDec(dr.Item(iIndex))
                    Else
                        .RefVal = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.MeasValIndex)
                    If Not dr.IsDBNull(iIndex) Then
                        .CEMSResponse = CDec(dr.Item(iIndex))
                    Else
                        .CEMSResponse = Nothing
                    End If

                    ' Cylinder IDs are trimmed here, and a null becomes "", so the import always
                    ' gets a string to trim and fix.
                    iIndex = dr.GetOrdinal(QueryResultData.CylinderID_LowGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .CylinderID(GasLevelCodeType.CAL_L) = CStr(dr.Item(iIndex)).Trim
                    Else
                        .CylinderID(GasLevelCodeType.CAL_L) = ""
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.CylinderID_MidGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .CylinderID(GasLevelCodeType.CAL_M) = CStr(dr.Item(iIndex)).Trim
                    Else
                        .CylinderID(GasLevelCodeType.CAL_M) = ""
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.CylinderID_HighGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .CylinderID(GasLevelCodeType.CAL_H) = CStr(dr.Item(iIndex)).Trim
                    Else
                        .CylinderID(GasLevelCodeType.CAL_H) = ""
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.Expiration_LowGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .ExpirationDate(GasLevelCodeType.CAL_L) = CDate(dr.Item(iIndex))
                    Else
                        .ExpirationDate(GasLevelCodeType.CAL_L) = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.Expiration_MidGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .ExpirationDate(GasLevelCodeType.CAL_M) = CDate(dr.Item(iIndex))
                    Else
                        .ExpirationDate(GasLevelCodeType.CAL_M) = Nothing
                    End If

                    iIndex = dr.GetOrdinal(QueryResultData.Expiration_HighGas_Index)
                    If Not dr.IsDBNull(iIndex) Then
                        .ExpirationDate(GasLevelCodeType.CAL_H) = CDate(dr.Item(iIndex))
                    Else
                        .ExpirationDate(GasLevelCodeType.CAL_H) = Nothing
                    End If

                    ' The vendor and gas-code columns get their own Try because GetOrdinal throws
                    ' when a column is absent, as in databases without these columns. A missing
                    ' column then blanks only these fields instead of ending the row.
                    Try
                        iIndex = dr.GetOrdinal(QueryResultData.VendorID_LowGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .VendorID(GasLevelCodeType.CAL_L) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .VendorID(GasLevelCodeType.CAL_L) = ""
                        End If

                        iIndex = dr.GetOrdinal(QueryResultData.VendorID_MidGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .VendorID(GasLevelCodeType.CAL_M) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .VendorID(GasLevelCodeType.CAL_M) = ""
                        End If

                        iIndex = dr.GetOrdinal(QueryResultData.VendorID_HighGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .VendorID(GasLevelCodeType.CAL_H) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .VendorID(GasLevelCodeType.CAL_H) = ""
                        End If
                    Catch ex As Exception
                        ' Every level is blanked on failure, even levels that were read before the
                        ' exception.
                        .VendorID(GasLevelCodeType.CAL_L) = ""
                        .VendorID(GasLevelCodeType.CAL_M) = ""
                        .VendorID(GasLevelCodeType.CAL_H) = ""
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0398", String.Format("Unable to find Vendor ID fields in Database."))
                    End Try

                    Try
                        iIndex = dr.GetOrdinal(QueryResultData.GasCode_LowGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .GasCode(GasLevelCodeType.CAL_L) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .GasCode(GasLevelCodeType.CAL_L) = ""
                        End If

                        iIndex = dr.GetOrdinal(QueryResultData.GasCode_MidGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .GasCode(GasLevelCodeType.CAL_M) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .GasCode(GasLevelCodeType.CAL_M) = ""
                        End If

                        iIndex = dr.GetOrdinal(QueryResultData.GasCode_HighGas_Index)
                        If Not dr.IsDBNull(iIndex) Then
                            .GasCode(GasLevelCodeType.CAL_H) = CStr(dr.Item(iIndex)).Trim
                        Else
                            .GasCode(GasLevelCodeType.CAL_H) = ""
                        End If
                    Catch ex As Exception
                        ' Nothing here, as opposed to "" for a null column, both reach the import
                        ' as an empty gas code.
                        .GasCode(GasLevelCodeType.CAL_L) = Nothing
                        .GasCode(GasLevelCodeType.CAL_M) = Nothing
                        .GasCode(GasLevelCodeType.CAL_H) = Nothing
                        MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0396", String.Format("Unable to find GasCode fields in database."))
                    End Try

                End With
            Catch ex As Exception
                ' The record ID decides the outcome: still -1 means nothing usable was read, so
                ' qrd is dropped; otherwise the partly filled row is kept and the error text is
                ' reported.
                If qrd.CGALinRecordID = -1 Then
                    qrd = Nothing
                    MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0319", String.Format("Invalid Linearity Record ID imported."))
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.WarningMinor, "BDI-0320", ex.Message)
                End If
                bRetVal = False
            End Try
            Return bRetVal
        End Function


#End Region

        ' generic functions that could apply to all chromatogram data
        Private Shared Sub CalculateTestNumbers(ByRef tsdTests As List(Of TestSummaryData))
            ' Each test number is "{ComponentID}-LIN", then H or L (nothing for DUAL), then
            ' two-digit year, month, day and hour of BeginDateTime_. For example, component ABC
            ' with span H and a begin time in a year ending 07, month 3, day 9, hour 14 gives
            ' ABC-LINH07030914. Tests without a begin time get the literal placeholder
            ' ABC-LINYYMMDDHH. Tests for the same component, scale and hour receive the same
            ' number.
            Dim sSampleTestIDBase As String = ""
            For Each tsd As TestSummaryData In tsdTests
                If (tsd.BeginDateTime_.HasValue) Then
                    Dim dtmInjTime As Date = DateTime.MinValue
                    Dim sLevel As String = ""
                    Select Case tsd.SpanScaleCode
                        Case SpanScaleCodeType.H
                            sLevel = "H"
                        Case SpanScaleCodeType.L
                            sLevel = "L"
                    End Select
                    dtmInjTime = tsd.BeginDateTime_.Value
                    sSampleTestIDBase = String.Format("{0}-LIN{1}{2}{3}{4}{5}", tsd.ComponentID, sLevel, _
                                                      Format(dtmInjTime.Year Mod 100, "00"), Format(dtmInjTime.Month, "00"), _
                                                      Format(dtmInjTime.Day, "00"), Format(dtmInjTime.Hour, "00"))
                Else
                    sSampleTestIDBase = String.Format("{0}-LINYYMMDDHH", tsd.ComponentID)
                End If
                tsd.TestNumber = sSampleTestIDBase
            Next
        End Sub

    End Class
End Namespace
