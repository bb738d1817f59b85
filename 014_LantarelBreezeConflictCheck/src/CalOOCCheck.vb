' Flags hourly conflicts between each analyzer's QA cal status and the validity of the emission
' values that analyzer governs. Run walks the config records for the plan's ORIS code and pairs
' each cal-status record with the unit op-time series and the cal-status series. It hands them to
' Run_OneVMC once for the concentration VMC and, for NOx, O2 and CO2, once more for a mass VMC.
' Run_OneVMC resolves the VMC series and calls CheckForConflicts, which parses each hour's status
' string and adds conflicts to the shared collection. FindSpanForHour supplies the span values
' that can excuse an out-of-control hour on a dual-range analyzer.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlMonPlan.XmlMonPlanEnums
Imports Lantarel.Breeze.XmlQACert ' just for stats calculatins
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.DataImport.CalData
Imports System.Collections.Generic
Imports Lantarel.Common.Version

Friend Module CalOOCCheck

#Region " Messages "

#Region " Offline "
	Const cFailedCal As String = "{0} failed a cal check."
	Const cFailedIntfCheck As String = "{0} failed an interference check."
#End Region

#Region " Online "

	''' <summary>
	''' {0} is the analyzer label chosen in CheckForConflicts and {1} is the monitor code as an
	''' integer padded to two digits, so MC 5 shows as "MC 05".
	''' </summary>
	Const cOOCButMCIsValid As String = "{0} is out-of-control, but the monitor code (MC {1:00}) indicates the data is valid."
	Const cNoSUGracePeriodAllowed As String = "Startup grace period is not allowed because the most recent cal was offline."
	Const cPossiblyOOCButMCIsValid As String = "{0} could be out-of-control. Make sure there are at least 2 valid data points 15+ minutes apart in the hour."
	Const cMustPassCalOnBothRanges As String = "After a failed cal, a dual-range analyzer is OOC until it passes a cal on BOTH ranges."
	Const cMostRecentCalFailed As String = "The most recent {0} cal failed."
	Const cOOC_NSD As String = "There is not enough valid data for the hour to be valid."
	Const cOOC_ProbableNSD As String = "There may not be enough valid data for the hour to be valid."

#End Region

#End Region

	''' <summary>
	''' Returns False when a required series is missing or a per-VMC check fails. Results are
	''' combined with And rather than AndAlso, so every remaining record is still checked after a
	''' failure. Conflicts are added to the collection and do not change the return value.
	''' </summary>
	Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, _
	 ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean

		Dim result As Boolean = True

		' Prepare for the most efficient way to check the hour
		Dim opTimeDPA As IDPANumeric = Nothing
		For Each breezeRecordQACalStatus As BreezeHourlyConfigRecord In breezeRecords.Values
			Dim runOneCheck As Boolean = True
			' Records for other plants are skipped, so only the plan's own ORIS code is checked.
			If breezeRecordQACalStatus.ORIS <> mp.ORISCode_ Then
				Continue For
			End If
			Select Case breezeRecordQACalStatus.Parameter
				Case BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange _
				  , BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange _
				  , BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange _
				  , BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange _
				  , BreezeHourlyParameterEnum.O2Dry_QACalStatus _
				  , BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange _
				  , BreezeHourlyParameterEnum.O2Wet_QACalStatus _
				  , BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange _
				  , BreezeHourlyParameterEnum.CO2_QACalStatus _
				  , BreezeHourlyParameterEnum.CO2_QACalStatusLowRange _
				  , BreezeHourlyParameterEnum.Flow_QACalStatus _
				  , BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus
					Dim opTimeDpaName As String = HourlyParameterFunctions.AssembleItemName(breezeRecordQACalStatus.ORIS, breezeRecordQACalStatus.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time)
					' The op-time series is cached across iterations and looked up again only when
					' the unit/stack/pipe changes, so consecutive records for one location share a
					' single lookup. After a failed lookup it is Nothing, so the next record tries
					' again.
					If opTimeDPA Is Nothing OrElse opTimeDPA.Key <> opTimeDpaName Then
						opTimeDPA = TryCast(rawHourlyData.ItemOrNothing(opTimeDpaName), IDPANumeric)
						If opTimeDPA Is Nothing Then
							MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0218", "Can't run cal status check because unit op-time DPA is missing.", _
							  "Key=" & breezeRecordQACalStatus.ItemName, _
							  "OpTimeKey=" & opTimeDpaName)
							runOneCheck = False
							result = False
						End If
					End If

					' A series that exists but is not a string series counts as missing, because
					' TryCast returns Nothing.
					Dim calStatusDPA As DPA(Of String) = TryCast(rawHourlyData.ItemOrNothing(breezeRecordQACalStatus.ItemName), DPA(Of String))
					If calStatusDPA Is Nothing Then
						MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0219", "Can't run cal status check because DPA is missing.", _
						  "Key=" & breezeRecordQACalStatus.ItemName)
						runOneCheck = False
						result = False
					End If

					' otherParam keeps its default unless a mass VMC applies. SO2 and Flow never
					' set it, so the second Run_OneVMC call below is skipped for them.
					Dim emissionParam As BreezeHourlyParameterEnum = Nothing
					Dim otherParam As BreezeHourlyParameterEnum = Nothing
					Select Case breezeRecordQACalStatus.Parameter
						Case BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange, _
						BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange
							emissionParam = BreezeHourlyParameterEnum.NOxppm_VMC
							otherParam = BreezeHourlyParameterEnum.NoxMass_lb_QA_VMC20006
						Case BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange, _
						BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange
							emissionParam = BreezeHourlyParameterEnum.SO2ppm_VMC
						Case BreezeHourlyParameterEnum.O2Dry_QACalStatus, _
						BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange
							emissionParam = BreezeHourlyParameterEnum.O2Dry_VMC
							otherParam = BreezeHourlyParameterEnum.O2Mass_lb_QA_VMC26004
						Case BreezeHourlyParameterEnum.O2Wet_QACalStatus, _
						BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange
							emissionParam = BreezeHourlyParameterEnum.O2Wet_VMC
							otherParam = BreezeHourlyParameterEnum.O2MassWet_lb_QA_VMC27004
						Case BreezeHourlyParameterEnum.CO2_QACalStatus, _
						BreezeHourlyParameterEnum.CO2_QACalStatusLowRange
							emissionParam = BreezeHourlyParameterEnum.CO2_VMC
							otherParam = BreezeHourlyParameterEnum.Co2Mass_ton_QA_VMC24005
						Case BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus, _
						  BreezeHourlyParameterEnum.Flow_QACalStatus
							emissionParam = BreezeHourlyParameterEnum.Flow_VMC
						Case Else
							MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0220", "Can't run cal status check. Unrecognized config record.", _
							  "Key=" & breezeRecordQACalStatus.ItemName)
							runOneCheck = False
							result = False
					End Select

					' The op-time and cal-status series must both be present. The same two series
					' are reused for the concentration VMC and for the mass VMC.
					If runOneCheck Then
						runOneCheck = Run_OneVMC(mp, breezeRecords, breezeRecordQACalStatus, rawHourlyData, opTimeDPA, calStatusDPA, emissionParam, conflicts)
						result = result And runOneCheck

						If otherParam <> Nothing Then
							runOneCheck = Run_OneVMC(mp, breezeRecords, breezeRecordQACalStatus, rawHourlyData, opTimeDPA, calStatusDPA, otherParam, conflicts)
							result = result And runOneCheck
						End If
					End If

			End Select
		Next

		Return result

	End Function

	''' <summary>
	''' Resolves the VMC series named by emissionParam at the record's unit/stack/pipe and runs
	''' CheckForConflicts against it. Returns False only when that series is missing, after raising
	''' BCC-0427.
	''' </summary>
	Private Function Run_OneVMC(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, _
	  ByVal breezeRecordQACalStatus As BreezeHourlyConfigRecord, ByVal rawHourlyData As DPADictionary, _
	  ByVal dpaOpTime As IDPANumeric, ByVal dpaCalStatus As DPA(Of String), ByVal emissionParam As BreezeHourlyParameterEnum, ByVal conflicts As ConflictCollection) As Boolean

		' Given the cal data, find the emissions VMC.
		Dim runOneCheck As Boolean = True
		Dim dpaMeasured As IDPANumeric = Nothing

		Dim vmcItemName As String = HourlyParameterFunctions.AssembleItemName(breezeRecordQACalStatus.ORIS, breezeRecordQACalStatus.UnitStackPipeID, emissionParam)

		Select Case emissionParam
			Case BreezeHourlyParameterEnum.NoxMass_lb_QA_VMC20006, _
			  BreezeHourlyParameterEnum.O2Mass_lb_QA_VMC26004, _
			  BreezeHourlyParameterEnum.O2MassWet_lb_QA_VMC27004, _
			  BreezeHourlyParameterEnum.Co2Mass_ton_QA_VMC24005
				' Mass VMCs are optional. If no config record exists for one, the check is skipped
				' and counts as passed, so a unit without that mass VMC raises no error.
				If Not breezeRecords.ItemExists(vmcItemName) Then
					Return True
				End If
			Case Else
		End Select

		' Run the most typical VMC status - the calculated data qual VMC
		If dpaMeasured Is Nothing OrElse dpaMeasured.Key <> vmcItemName Then
			' dpaMeasured starts as Nothing, so this lookup happens on every call.
			dpaMeasured = TryCast(rawHourlyData.ItemOrNothing(vmcItemName), IDPANumeric)
			If dpaMeasured Is Nothing Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BCC-0427", "Can't run cal status check because emission data DPA is missing.", _
				  "Key=" & breezeRecordQACalStatus.ItemName, _
				  "VMCKey=" & vmcItemName)
				runOneCheck = False
			End If
		End If

		' Run the checks on this VMC if the required DPAs are present
		If runOneCheck Then
			runOneCheck = runOneCheck And CheckForConflicts(mp, breezeRecordQACalStatus, dpaCalStatus, dpaMeasured, dpaOpTime, conflicts)
		End If

		Return runOneCheck

	End Function

	''' <summary>
	''' Walks every hour of the op-time series and uses the same index into the cal-status and
	''' emission series, so all three are expected to cover the same hours. Online conflicts name
	''' both the emission VMC and the cal-status item, while offline ones name only the cal-status
	''' item.
	''' </summary>
	Private Function CheckForConflicts( _
	  ByVal mp As MonitoringPlan, _
	  ByVal breezeRecordCalStatus As BreezeHourlyConfigRecord, _
	  ByVal dpaCalStatus As DPA(Of String), _
	  ByVal dpaEmissionVMC As IDPANumeric, _
	  ByVal dpaOpTime As IDPANumeric, _
	  ByVal conflicts As ConflictCollection _
	  ) As Boolean

		Dim passed As Boolean = True

		Dim conflictItemNamesOnline() As OneConflict.OneConflictItemName = New OneConflict.OneConflictItemName() _
		  {New OneConflict.OneConflictItemName(dpaEmissionVMC.Key, False, True) _
		  , New OneConflict.OneConflictItemName(breezeRecordCalStatus.ItemName, True)}
		Dim conflictItemNamesOffline() As OneConflict.OneConflictItemName = New OneConflict.OneConflictItemName() _
		  {New OneConflict.OneConflictItemName(breezeRecordCalStatus.ItemName, True)}
		Dim analyzerName As String = Nothing
		Dim failedCalMsg As String = cFailedCal
		Dim componentType As SpanComponentTypeCodeType = Nothing
		' spanScale starts at Low. The LowRange cases change it to High and Flow changes it to
		' None, and None turns off the dual-range span test further down.
		Dim spanScale As SpanScaleCodeType = SpanScaleCodeType.Low
		Select Case breezeRecordCalStatus.Parameter
			Case BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange
				analyzerName = "NOx/H"
				componentType = SpanComponentTypeCodeType.NOx
			Case BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange
				analyzerName = "NOx/L"
				componentType = SpanComponentTypeCodeType.NOx
				spanScale = SpanScaleCodeType.High
			Case BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange
				analyzerName = "SO2/H"
				componentType = SpanComponentTypeCodeType.SO2
			Case BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange
				analyzerName = "SO2/L"
				componentType = SpanComponentTypeCodeType.SO2
				spanScale = SpanScaleCodeType.High
			Case BreezeHourlyParameterEnum.O2Dry_QACalStatus
				analyzerName = "O2"
				componentType = SpanComponentTypeCodeType.O2
			Case BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange
				analyzerName = "O2/L"
				componentType = SpanComponentTypeCodeType.O2
				spanScale = SpanScaleCodeType.High
			Case BreezeHourlyParameterEnum.O2Wet_QACalStatus
				analyzerName = "O2wet"
				componentType = SpanComponentTypeCodeType.O2
			Case BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange
				analyzerName = "O2wet/L"
				componentType = SpanComponentTypeCodeType.O2
				spanScale = SpanScaleCodeType.High
			Case BreezeHourlyParameterEnum.CO2_QACalStatus
				analyzerName = "CO2"
				componentType = SpanComponentTypeCodeType.CO2
			Case BreezeHourlyParameterEnum.CO2_QACalStatusLowRange
				analyzerName = "CO2/L"
				componentType = SpanComponentTypeCodeType.CO2
				spanScale = SpanScaleCodeType.High
			Case BreezeHourlyParameterEnum.Flow_QACalStatus
				analyzerName = "Flow monitor"
				componentType = SpanComponentTypeCodeType.Flow
				spanScale = SpanScaleCodeType.None
			Case BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus
				analyzerName = "Flow monitor"
				' The interference check reuses the failed-cal path but with its own message.
				failedCalMsg = cFailedIntfCheck
				componentType = SpanComponentTypeCodeType.Flow
				spanScale = SpanScaleCodeType.None
		End Select

		For hourOffset As Integer = 0 To dpaOpTime.Count - 1
			Dim calStatusString As String = dpaCalStatus.GetValue(hourOffset)
			' Hours with no cal status are skipped entirely, so they raise no conflicts even when
			' the unit ran.
			If String.IsNullOrEmpty(calStatusString) Then Continue For
			If calStatusString Is Nothing Then calStatusString = ""
			' A missing op-time value counts as zero, so that hour is treated as down. Any
			' positive op time, for example 0.25, counts as up.
			Dim unitUp As Boolean = dpaOpTime.GetValue_Decimal(hourOffset).ValueOrZero > 0

			Dim calInfo As HourlyCalStatusInfo = ParseCalStatusString(calStatusString)
			Dim tstamp As DateTime = dpaOpTime.TimestampForIndex(hourOffset)

			If unitUp Then

				Dim emissionValue As TermiteDecimal = dpaEmissionVMC.GetValue_Decimal(hourOffset)
				Dim emissionMC As MCFunctions.MCEnum = dpaEmissionVMC.GetMC(hourOffset)
				' A failed cal while the unit runs is reported as an online warning, but with the
				' offline item list, so only the cal-status item is tagged.
				If calInfo.CalFailedInHour Then
					conflicts.Add("BCC-0222", String.Format(failedCalMsg, analyzerName), ConflictSeverity.OnlineWarning, tstamp, conflictItemNamesOffline)
				End If
				' Each out-of-control state raises a Serious conflict only when the emission
				' monitor code still marks the hour as good. Some states then add an Info note
				' explaining the state.
				Select Case calInfo.OOCStatus
					Case OOCStatus.DualRangeAfterFailedCal
						If MCFunctions.IsMonitorCodeGood(emissionMC) Then
							conflicts.Add("BCC-0223", String.Format(cOOCButMCIsValid, analyzerName, CInt(emissionMC)), ConflictSeverity.Serious, tstamp, conflictItemNamesOnline)
						End If
						conflicts.Add("BCC-0224", cMustPassCalOnBothRanges, ConflictSeverity.Info, tstamp, conflictItemNamesOffline)

					Case OOCStatus.[True], OOCStatus.TrueWithInvalidCycles
						If MCFunctions.IsMonitorCodeGood(emissionMC) Then
							Dim conflictsApply As Boolean = True
							' For dual-range analyzers, the hour's emission value decides which
							' range applies. Example: with spanScale Low, a high span of 100 and
							' an emission of 40, 40 < 100, so conflictsApply becomes False and no
							' BCC-0225 is raised. With spanScale High and an emission of 120, 120
							' > 100 also clears it. If either span is missing, the low span has a
							' default high range, or either value is missing, the conflict still
							' applies.
							If spanScale <> SpanScaleCodeType.None Then
								' Figure out if the span check applies

								Dim highSpan As MonitoringSpanData = FindSpanForHour(mp, breezeRecordCalStatus.UnitStackPipeID, componentType, SpanScaleCodeType.High, tstamp)
								Dim lowSpan As MonitoringSpanData = FindSpanForHour(mp, breezeRecordCalStatus.UnitStackPipeID, componentType, SpanScaleCodeType.Low, tstamp)

								If highSpan IsNot Nothing AndAlso lowSpan IsNot Nothing Then
									If Not lowSpan.DefaultHighRange_.HasValue AndAlso emissionValue.HasValue Then
										' The dual-range resolution only matters for dual-range analyzers.
										Dim highSpanValue As Decimal? = highSpan.SpanValue_
										If highSpanValue.HasValue Then
											If spanScale = SpanScaleCodeType.Low AndAlso emissionValue.GetValueOrDefault() < highSpanValue.GetValueOrDefault() Then
												conflictsApply = False
											ElseIf spanScale = SpanScaleCodeType.High AndAlso emissionValue.GetValueOrDefault() > highSpanValue.GetValueOrDefault() Then
												conflictsApply = False
											End If
										End If
									End If
								End If
							End If

							If conflictsApply Then
								conflicts.Add("BCC-0225", String.Format(cOOCButMCIsValid, analyzerName, CInt(emissionMC)), ConflictSeverity.Serious, tstamp, conflictItemNamesOnline)
							End If
						End If
						' TrueWithInvalidCycles also reports that no startup grace period applies,
						' whether or not the monitor code is good.
						If calInfo.OOCStatus = OOCStatus.TrueWithInvalidCycles Then
							conflicts.Add("BCC-0234", cNoSUGracePeriodAllowed, ConflictSeverity.Info, tstamp, conflictItemNamesOffline)
						End If

					Case OOCStatus.InvalidAfterFailedCal
						If MCFunctions.IsMonitorCodeGood(emissionMC) Then
							conflicts.Add("BCC-0226", String.Format(cOOCButMCIsValid, analyzerName, CInt(emissionMC)), ConflictSeverity.Serious, tstamp, conflictItemNamesOnline)
						End If
						' The "most recent cal failed" note is added only when the failure was in
						' an earlier hour, because a failure in this same hour was already
						' reported above.
						If Not calInfo.CalFailedInHour Then
							conflicts.Add("BCC-0227", String.Format(cMostRecentCalFailed, analyzerName), ConflictSeverity.Info, tstamp, conflictItemNamesOffline)
						End If

					Case OOCStatus.NotSufficientData
						If MCFunctions.IsMonitorCodeGood(emissionMC) Then
							conflicts.Add("BCC-0228", String.Format(cOOCButMCIsValid, analyzerName, CInt(emissionMC)), ConflictSeverity.Serious, tstamp, conflictItemNamesOnline)
							' Unlike the notes for the other states, the not-sufficient-data note
							' is added only together with the Serious conflict.
							conflicts.Add("BCC-0229", cOOC_NSD, ConflictSeverity.Info, tstamp, conflictItemNamesOffline)
						End If

					Case OOCStatus.ProbablyNSD
						If MCFunctions.IsMonitorCodeGood(emissionMC) Then
							conflicts.Add("BCC-0230", String.Format(cPossiblyOOCButMCIsValid, analyzerName, CInt(emissionMC)), ConflictSeverity.OnlineWarning, tstamp, conflictItemNamesOnline)
						End If

				End Select

			Else

				' When the unit is down, only failed cals are reported, as offline warnings, and
				' the out-of-control status is not examined.
				If calInfo.CalFailedInHour Then
					conflicts.Add("BCC-0232", String.Format(failedCalMsg, analyzerName), ConflictSeverity.OfflineWarning, tstamp, conflictItemNamesOffline)
				End If

			End If

		Next

		Return passed

	End Function

	''' <summary>
	''' Looks up the span for one component, scale and hour in the plan. Any exception from the
	''' lookup is raised as BCC-0233 in an error message box and turned into Nothing. That leaves
	''' the caller's conflict in force, since both spans are needed to excuse it.
	''' </summary>
	Private Function FindSpanForHour(ByVal mp As MonitoringPlan, ByVal uspID As String, _
	  ByVal componentType As SpanComponentTypeCodeType, ByVal spanScale As SpanScaleCodeType, ByVal tstamp As Date) As MonitoringSpanData

		Dim result As MonitoringSpanData = Nothing

		Try
			result = mp.FindUnitStackPipe_(uspID).FindSpan_(componentType, spanScale, tstamp)
		Catch ex As Exception
			MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.ErrorMsgBox, "BCC-0233", "Can't find span in monitor plan.", _
			  "USPID=" & uspID, _
			  "CompType=" & componentType.ToString(), _
			  "Scale=" & FirstEnumName(spanScale), _
			  "TStamp=" & tstamp, _
			  ex.Message)
			Return Nothing
		End Try

		Return result

	End Function

End Module
