Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.MODCFunctions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

	''' <summary>
	''' Shared helpers that prepare O2 report data in stages. PrepareData1 copies raw readings and
	''' sets the initial MODCs. PrepareData2 substitutes missing data or marks MODC 46. PrepareData3
	''' repeats the MODC 46 marking after adjusted heat input. The later stages read the series that
	''' PrepareData1 saved in the report dictionary.
	''' </summary>
	Public Class O2
		' All methods are shared, so prevent instantiation
		Private Sub New()
		End Sub

		''' <summary>
		''' Returns false if any location fails; the remaining locations are still processed.
		''' </summary>
		Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, _
		 ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

			Dim retVal As Boolean = True 'assume success

			' Get O2 data and MODCs for each monitoring location.
			For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
				' And (not AndAlso) evaluates both sides, so every location and its bypass pass
				' still run after an earlier failure. The result is false if any call failed.
				retVal = retVal And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, False)

				' If the unit has a primary bypass stack, repeat for that stack
				RaiseMessage(SeverityLevel.Progress, "BEM-1184", String.Format("Checking for '{0}' Primary Bypass O2 concentration...", usp.ID_))
				' Second pass for the primary bypass stack. PrepareData1_OneUSP returns success at
				' once when no bypass NOX system is found.
				retVal = retVal And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, True)
			Next

			Return retVal
		End Function

		''' <summary>
		''' usePBData selects the bypass-stack keys: Sys2 report keys and swapped raw VMC keys.
		''' </summary>
		Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
		 ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean

			Dim retVal As Boolean = True 'assume success

			Dim lastDateInQuarter As DateTime = GetLastDateTimeInQuarter(firstDateInQuarter)

			' A bypass system counts only if it is found at the first or the last hour of the
			' quarter.
			If usePBData AndAlso usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) Is Nothing AndAlso _
			   usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) Is Nothing Then
				RaiseMessage(SeverityLevel.Progress, "BEM-1185", "Primary Bypass NOX rate system not defined.")
				Return retVal
			End If

			Dim usage As New O2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)

			If usage.IsUsedForCO2Conc OrElse usage.IsUsedForHeatInput OrElse usage.IsUsedForNOxRate OrElse usage.IsUsedForMoisture Then
				' Get key strings and DPAs.
				Dim rawKD As New RawKeysAndDPAs
				Dim reportKD As New ReportKeysAndDPAs

				' Both Setup calls run even if the first fails, so all missing-data errors are
				' reported together.
				retVal = retVal And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData, usePBData)

				retVal = retVal And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS, usePBData)

				If retVal Then

					' With no operating hour this returns before SaveNewReportDPAs, so no O2
					' report series are added for this location. Later steps stop at the same
					' test.
					If Not reportKD.dpaUnitTime.IsAnyValueNonZero() Then
						' There is no operating time to consider. Skip the rest of the O2 processing.
						Return retVal
					End If

					' Assign CID and MID
					retVal = retVal And Prepare1_CIDAndMID(rawKD, reportKD)

					' If raw O2 dry, Prepare O2 Dry values and MODCs. Do the same for wet.
					Dim isO2DryUsed As Boolean = usage.IsO2DryUsedForCO2Conc OrElse usage.IsO2DryUsedForHeatInput _
					  OrElse usage.IsO2DryUsedForNOxRate OrElse usage.IsUsedForMoisture
					' Moisture use turns on both the dry and the wet preparation.
					Dim isO2WetUsed As Boolean = usage.IsO2WetUsedForCO2Conc OrElse usage.IsO2WetUsedForHeatInput _
					  OrElse usage.IsO2WetUsedForNOxRate OrElse usage.IsUsedForMoisture

					If isO2DryUsed Then
						retVal = retVal And Prepare1_O2DryValueAndMODC(mp, usp, rawKD, reportKD)
					End If

					If isO2WetUsed Then
						retVal = retVal And Prepare1_O2WetValueAndMODC(mp, usp, rawKD, reportKD)
					End If

					' Add the new report DPAs to the report hourly data dictionary
					reportKD.SaveNewReportDPAs()
				End If
			End If

			'--------------
			' Return success or failure
			'--------------
			Return retVal
		End Function
		''' <summary>
		''' Copies the raw CID and MID series under the report keys. A basis with no raw series gets
		''' no report series. Always returns true.
		''' </summary>
		Private Shared Function Prepare1_CIDAndMID(ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean

			Dim retVal As Boolean = True 'assume success


			'--------------
			' CID: Clone the raw data to report data
			'--------------
			If rawKD.dpaDryCID IsNot Nothing Then
				reportKD.dpaDryCID = rawKD.dpaDryCID.Clone(reportKD.keyDryCID)
			End If


			'--------------
			' MID: Clone the raw data to report data
			'--------------
			If rawKD.dpaDryMID IsNot Nothing Then
				reportKD.dpaDryMID = rawKD.dpaDryMID.Clone(reportKD.keyDryMID)
			End If


			'--------------
			' CID: Clone the raw data to report data
			'--------------
			If rawKD.dpaWetCID IsNot Nothing Then
				reportKD.dpaWetCID = rawKD.dpaWetCID.Clone(reportKD.keyWetCID)
			End If


			'--------------
			' MID: Clone the raw data to report data
			'--------------
			If rawKD.dpaWetMID IsNot Nothing Then
				reportKD.dpaWetMID = rawKD.dpaWetMID.Clone(reportKD.keyWetMID)
			End If

			Return retVal	'report success
		End Function

		''' <summary>
		''' When rawKD.dpaDryVMC is not present, no dry values or MODCs are prepared.
		''' </summary>
		Private Shared Function Prepare1_O2DryValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
			ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean


			Dim retVal As Boolean = True 'assume success


			'--------------
			' Data and MODC: Calculate the data and MODCs
			'--------------

			' Clone the raw data to report data
			If rawKD.dpaDryVMC Is Nothing Then Return retVal
			reportKD.dpaDryValue = CType(rawKD.dpaDryVMC.Clone(reportKD.keyDryValue), IDPANumeric)
			' Report values keep one decimal; for example, a raw 20.87 becomes 20.9.
			reportKD.dpaDryValue.RoundingDigits = 1
			reportKD.dpaDryValue.RoundAllValues()


			' Create the MODC DPA
			reportKD.dpaDryMODC = New DPANumeric(Of Integer)("BEM-0438", reportKD.dpaUnitTime.BeginDate, reportKD.keyDryMODC)

			' Use a non-blank MID from the current day to check if the monitor is invalid.
			Dim resultingMID As IDPA = reportKD.dpaDryMID
			' MID fallback order: the O2 MID for this basis, then the NOx rate MID, then the
			' moisture MID. The chosen series selects the monitoring systems used for the MODCs.
			If resultingMID Is Nothing Then resultingMID = rawKD.dpaNOxRateMID
			If resultingMID Is Nothing Then resultingMID = rawKD.dpaMoistureMID

			If resultingMID Is Nothing Then
				' No MID data. Can't determine O2 MODC.
				RaiseMessage(SeverityLevel.Error, "BEM-0439", "Can't find MID data. Can't determine dry O2 MODC.", _
				  "Key=" & reportKD.dpaDryMODC.Key)

				' Returns before any hour is set. The new MODC series stays empty but is still
				' saved by the caller.
				Return False	' failed
			End If

			retVal = retVal And PrepareO2CommonMODCs(mp, usp, rawKD.dpaDryVMC, rawKD.dpaDryVMC_OtherStack, reportKD.dpaDryValue, reportKD.dpaDryMODC, reportKD.dpaDryCID, resultingMID, reportKD)


			Return retVal

		End Function

		Private Shared Function Prepare1_O2WetValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
			 ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean


			Dim retVal As Boolean = True 'assume success


			'--------------
			' Data and MODC: Calculate the data and MODCs
			'--------------

			' Clone the raw data to report data
			If rawKD.dpaWetVMC Is Nothing Then Return retVal
			reportKD.dpaWetValue = CType(rawKD.dpaWetVMC.Clone(reportKD.keyWetValue), IDPANumeric)
			reportKD.dpaWetValue.RoundingDigits = 1
			reportKD.dpaWetValue.RoundAllValues()


			' Create the MODC DPA
			reportKD.dpaWetMODC = New DPANumeric(Of Integer)("BEM-0440", reportKD.dpaUnitTime.BeginDate, reportKD.keyWetMODC)

			' Use a non-blank MID from the current day to check if the monitor is invalid.
			Dim resultingMID As IDPA = reportKD.dpaWetMID
			If resultingMID Is Nothing Then resultingMID = rawKD.dpaNOxRateMID
			If resultingMID Is Nothing Then resultingMID = rawKD.dpaMoistureMID

			If resultingMID Is Nothing Then
				' No MID data. Can't determine O2 MODC.
				RaiseMessage(SeverityLevel.Error, "BEM-0441", "Can't find MID data. Can't determine wet O2 MODC.", _
				  "Key=" & reportKD.dpaWetMODC.Key)

				Return False	' failed
			End If

			retVal = retVal And PrepareO2CommonMODCs(mp, usp, rawKD.dpaWetVMC, rawKD.dpaWetVMC_OtherStack, reportKD.dpaWetValue, reportKD.dpaWetMODC, reportKD.dpaWetCID, resultingMID, reportKD)

			Return retVal
		End Function

		''' <summary>
		''' Sets the initial MODC of each operating hour for one O2 basis; non-operating hours are
		''' never written. Down monitor codes, missing or unknown monitoring systems and null values
		''' make the result false. Other invalid monitor codes only add to the substitution count.
		''' </summary>
		Private Shared Function PrepareO2CommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal dpaRawVMC As IDPANumeric, ByVal dpaRawVMCOtherStack As IDPANumeric, ByVal dpaValue As IDPANumeric, _
		  ByVal dpaMODC As IDPANumeric, ByVal dpaCID As IDPA, ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean

			Dim retVal As Boolean = True 'assume success

			Dim numMCDown As Integer
			Dim numMCDownHours As Integer
			Dim firstHourCodeDown As DateTime
			Dim numNullHours As Integer
			Dim firstHourNoData As DateTime
			Dim numMIDErrorHours As Integer
			Dim numMetErrorHours As Integer
			Dim numLikeKindHours As Integer


			' Get the monitoring system DPA for this location
			Dim dpaMonSys As DPA(Of MonitoringSystemData) = usp.FindMonSystemsDPA_(CType(dpaMID, DPA(Of String)))

			' Step thru the hours, setting the MODC at each hour
			For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1

				If reportKD.IsOpHour(i) Then

					Dim tstamp As DateTime = reportKD.dpaUnitTime.TimestampForIndex(i)


					' If a primary bypass system is defined and this stack is down while the other
					'  stack is not, the primary bypass MODC is assigned.
					' If both stacks are down, an error is reported.
					' Otherwise the MODC starts at 99.

					Dim MODCValue As MODCEnum = MODCEnum.CEMMalfunction

					' Read once and used for both the bypass test and the down and good tests
					' below.
					Dim rawVMCMC As MCFunctions.MCEnum = dpaRawVMC.GetMC(i)
					' The bypass system is looked up per hour, so the bypass rule applies only to
					' hours inside that system's active period.
					If usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, tstamp) IsNot Nothing Then
						If dpaRawVMCOtherStack Is Nothing Then
							' Could not find the other stack raw data, so we cant check for the other stack being down.
							RaiseMessage(SeverityLevel.Error, "BEM-1186", "NOx Primary Bypass monitoring system is defined, but raw data for 'other stack' is not available.", _
							  "Key=" & dpaRawVMC.Key)

							' Raised once for every operating hour in the bypass period, so a
							' missing other-stack series gives one error per hour. The hour then
							' goes through the normal rules below.
							retVal = False
						ElseIf MCFunctions.IsMonitorCodeDown(rawVMCMC) Then
							' The bypass MODC needs this stack down and the other stack not down.
							' If both are down, an error is raised and the hour falls through to
							' the normal rules below as a down hour.
							If MCFunctions.IsMonitorCodeDown(dpaRawVMCOtherStack.GetMC(i)) Then
								' Both stacks are down. Generate error.
								RaiseMessage(SeverityLevel.Error, "BEM-1187", _
								  String.Format("NOx Primary Bypass monitoring system is defined, but data for both stacks is offline for {0:yyyy/MM/dd HH:mm}.", tstamp), _
								  "Key1=" & dpaRawVMC.Key, _
								  "Key2=" & dpaRawVMCOtherStack.Key)
								retVal = False
							Else

								' Assign the PB MODC unconditionally
								MODCValue = MODCEnum.PrimaryBypassPort

							End If
						End If
					End If

					' Skipped only when the bypass MODC was assigned above.
					If MODCValue = MODCEnum.CEMMalfunction Then

						If MCFunctions.IsMonitorCodeDown(rawVMCMC) Then
							' numMCDownHours counts only down monitor codes, for the warning.
							' numMCDown counts every hour that will be substituted, for the
							' progress message.
							numMCDownHours += 1
							If numMCDownHours = 1 Then
								firstHourCodeDown = reportKD.dpaUnitTime.TimestampForIndex(i)
							End If
							numMCDown += 1

						ElseIf Not MCFunctions.IsMonitorCodeGood(rawVMCMC) Then
							' Mon code can be gt 000 and must be 001
							numMCDown += 1

						Else

							Dim codeAssigned As Boolean = False

							' Assign MODC based on monitoring system type
							Dim monSysDataI As MonitoringSystemData = dpaMonSys.GetValue(i)

							' A designation of NONE is treated the same as finding no monitoring
							' system.
							If monSysDataI Is Nothing OrElse monSysDataI.SystemDesignationCode = SystemDesignationCodeType.NONE Then
								' Could not find the monitoring system data
								numMIDErrorHours += 1
								numMCDown += 1
								codeAssigned = True


							Else
								' Map the system designation to a MODC: AFM and F give QA, C, G
								' and OT give redundant backup, and AMS gives non-redundant
								' backup. Any other designation leaves 99.
								Select Case monSysDataI.SystemDesignationCode
									Case SystemDesignationCodeType.P, SystemDesignationCodeType.PB
										MODCValue = MODCEnum.QA
									Case SystemDesignationCodeType.RB, SystemDesignationCodeType.B, SystemDesignationCodeType.RM
										MODCValue = MODCEnum.RedundantBackup
									Case SystemDesignationCodeType.DB
										MODCValue = MODCEnum.NonRedundantBackup
									Case Else
										' Error, could not determine type for this system
										numMetErrorHours += 1
										numMCDown += 1

										codeAssigned = True
								End Select
							End If

							If Not codeAssigned Then
								' The data is substituted if the value is null
								If dpaValue.GetValue_Decimal(i).IsNull Then
									numNullHours += 1
									If numNullHours = 1 Then
										firstHourNoData = reportKD.dpaUnitTime.TimestampForIndex(i)
									End If
									numMCDown += 1
									codeAssigned = True
								End If
							End If

							If Not codeAssigned Then
								Dim s As String = CStr(dpaCID.GetValue(i))

								' Like-kind overrides the designation MODC only for hours with a
								' known system and a non-null value, and only when the CID starts
								' with "LK".
								If Not String.IsNullOrEmpty(s) AndAlso s.StartsWith("LK") Then
									numLikeKindHours += 1
									MODCValue = MODCEnum.LikeKind	' assign 17 for like-kind
								End If
							End If

						End If

					End If

					'-----------------------------------------------------------------------------
					' At this point, either an actual MODC has been assigned in MODCValue,
					'  or it has been left at 99.
					'------------------------------------------------------------------------------

					dpaMODC.SetValue(i, CType(CInt(MODCValue), TermiteDecimal))

				End If

			Next

			' generate warning if monitor code was down and data was substituted during an operating hour 
			If numMCDownHours > 0 Then
				RaiseMessage(SeverityLevel.Warning, "BEM-0442", _
				  String.Format("O2 monitor code is down for {0} hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at {1}.", _
				  numMCDownHours, firstHourCodeDown), _
				  "Key=" & dpaRawVMC.Key)
				' Down monitor codes during operation are reported only as a warning, but they
				' still make the step fail. The same holds for the MID, system-type and null-value
				' warnings below.
				retVal = False	' failed
			End If

			' generate message if data was invalid
			If numMCDown > 0 Then
				' Progress message only; it does not change the result.
				RaiseMessage(SeverityLevel.Progress, "BEM-0443", _
				  String.Format("O2 data is invalid for {0} hours. Data will be substituted for these hours.", numMCDown), _
				  "Key=" & dpaValue.Key)
			End If

			' processed data over-ridden with "like kind analyzer" exception code
			If numLikeKindHours > 0 Then
				RaiseMessage(SeverityLevel.Progress, "BEM-0444", _
				  String.Format("O2 data for {0} hours is from a like-kind analyzer.", numLikeKindHours), _
				  "Key=" & dpaCID.Key)
			End If

			' generate error if monitoring system data could not be used to find mid
			If numMIDErrorHours > 0 Then
				RaiseMessage(SeverityLevel.Warning, "BEM-0445", _
				  String.Format("Could not determine the associated monitoring system for an O2 analyzer for {0} hours. Data will be substituted for these hours.", numMIDErrorHours), _
				  "Key=" & dpaMID.Key)
				retVal = False	' failed
			End If


			' generate error if monitoring system type could not be determined for mid
			If numMetErrorHours > 0 Then
				RaiseMessage(SeverityLevel.Warning, "BEM-0446", _
				  String.Format("Could not determine the type of monitoring system associated with an O2 analyzer for {0} hours. Data will be substituted for these hours.", numMetErrorHours), _
				  "Key=" & dpaMID.Key)
				retVal = False	' failed
			End If


			If numNullHours > 0 Then
				RaiseMessage(SeverityLevel.Warning, "BEM-0447", _
				  String.Format("O2 is Null for {0} hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at {1}.", _
				  numNullHours, firstHourNoData), _
				  "Key=" & dpaRawVMC.Key)
				retVal = False	' failed 
			End If

			'----------------------
			'return success or failure
			'----------------------
			Return retVal
		End Function

		'------------------------------------
		' PrepareData2 - Substitute for O2 as needed by the Missing Data Procedures
		'------------------------------------
		Public Shared Function PrepareData2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean

			Dim retVal As Boolean = True	' assume success

			For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
				retVal = retVal And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, history)
			Next

			Return retVal
		End Function
		Private Shared Function PrepareData2_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean

			Dim retVal As Boolean = True	' assume success

			Dim lastDateInQuarter As DateTime = GetLastDateTimeInQuarter(firstDateInQuarter)
			' Always false here, so this step uses only the primary report keys. Sys2 series from
			' the bypass run of PrepareData1 are not processed.
			Dim usePBData As Boolean = False

			Dim usage As New O2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)

			' If it isn't used directly or indirectly for NOx or CO2 or HI, return success
			If Not (usage.IsUsedForNOxRate OrElse usage.IsUsedForCO2Conc OrElse usage.IsUsedForHeatInput OrElse usage.IsUsedForMoisture OrElse usage.IsUsedForSO2Rate) Then
				Return retVal
			End If

			Dim rkd As New ReportKeysAndDPAs

			' Get key strings and DPAs.

			retVal = retVal And rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS, usePBData)

			If retVal Then
				If Not rkd.dpaUnitTime.IsAnyValueNonZero() Then
					' There is no operating time to consider. Skip the rest of the O2 processing.
					Return retVal
				End If

				' Use for heat input or CO2 takes the %PMA substitution path. The MODC 46 path is
				' used for a basis only when that basis is used for neither.
				If usage.IsO2DryUsedForHeatInput OrElse usage.IsO2DryUsedForCO2Conc Then

					' Create the dry %PMA data
					rkd.dpaDryPMA = New DPANumeric(Of TermiteDecimal)("BEM-0858", rkd.dpaUnitTime.BeginDate, rkd.keyDryPMA)
					rkd.dpaDryPMA.RoundingDigits = 1

					retVal = retVal And Prepare2PMAAndSubstituteData(mp, usp, rkd, history, MoistureBasisType.Dry)

				ElseIf usage.IsO2DryUsedForNOxRate OrElse usage.IsO2DryUsedForSO2Rate OrElse usage.IsUsedForMoisture Then

					' If PrepareData1 created no MODC series for this basis, nothing is marked.
					If rkd.dpaDryMODC IsNot Nothing Then
						' Assign MODC 46 to operating hours that are missing data due to invalid O2 data
						retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursOneO2(mp, usp, reportHourlyData, rkd, _
						  rkd.dpaDryMODC, rkd.dpaDryValue, True)
					End If
				End If

				If usage.IsO2WetUsedForHeatInput OrElse usage.IsO2WetUsedForCO2Conc Then

					' Create the wet %PMA data
					rkd.dpaWetPMA = New DPANumeric(Of TermiteDecimal)("BEM-0859", rkd.dpaUnitTime.BeginDate, rkd.keyWetPMA)
					rkd.dpaWetPMA.RoundingDigits = 1

					retVal = retVal And Prepare2PMAAndSubstituteData(mp, usp, rkd, history, MoistureBasisType.Wet)

				ElseIf usage.IsO2WetUsedForNOxRate OrElse usage.IsO2WetUsedForSO2Rate OrElse usage.IsUsedForMoisture Then

					If rkd.dpaWetMODC IsNot Nothing Then
						' Assign MODC 46 to operating hours that are missing data due to invalid O2 data
						retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursOneO2(mp, usp, reportHourlyData, rkd, _
						  rkd.dpaWetMODC, rkd.dpaWetValue, False)
					End If
				End If

				' Runs after both single-basis passes, so each basis can copy the other's MODC 46.
				If usage.IsUsedForMoisture Then
					' Assign 46 to both unless it is needed for other reasons also.
					retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursBothO2(mp, usp, rkd, rkd.dpaDryMODC, rkd.dpaWetMODC)
				End If

				' Add the new report DPAs to the report hourly data dictionary
				rkd.SaveNewReportDPAs()
			End If

			'----------------
			' Return success or failure
			'----------------
			Return retVal
		End Function
		Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData, ByVal moistureBasis As MoistureBasisType) As Boolean

			Dim retVal As Boolean = True	' assume success

			Dim qBegin As DateTime = reportKD.dpaUnitTime.BeginDate
			Dim qEnd As DateTime = reportKD.dpaUnitTime.EndDate
			Dim o2MODC As IDPANumeric = Nothing
			Dim o2Value As IDPANumeric = Nothing
			Dim o2PMA As IDPANumeric = Nothing
			Dim o2History As HistoryLoadableHourlyParameter = HistoryLoadableHourlyParameter.O2Dry_ValueWithMC

			' Any basis other than Wet is handled as dry.
			If moistureBasis <> MoistureBasisType.Wet Then
				o2MODC = reportKD.dpaDryMODC
				o2Value = reportKD.dpaDryValue
				o2PMA = reportKD.dpaDryPMA
				o2History = HistoryLoadableHourlyParameter.O2Dry_ValueWithMC
			Else
				o2MODC = reportKD.dpaWetMODC
				o2Value = reportKD.dpaWetValue
				o2PMA = reportKD.dpaWetPMA
				o2History = HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
			End If

			'--------------------
			' Get the point where we should start substituting data.
			'  This will either be:
			'	(1) The date of the first MODC 99.
			'	(2) The MDP start date if there is no MODC 99.
			'--------------------

			' Get the first MODC 99 in the quarter, if any
			Dim anyMODC99 As Boolean = False
			Dim firstMODC99 As DateTime
			Dim dpaI As IDPANumeric = o2MODC
			' Finds the first operating hour with MODC 99. A null MODC reads as 0 and does not
			' count.
			For i As Integer = 0 To dpaI.Count - 1
				If reportKD.IsOpHour(i) Then
					Dim val As TermiteDecimal = dpaI.GetValue_Decimal(i)
					If val.ValueOrZero = 99 Then
						anyMODC99 = True
						firstMODC99 = dpaI.TimestampForIndex(i)
						Exit For
					End If
				End If
			Next

			' Get the O2 MDP start date (O2.MDPSTART)
			Dim mdpStartList As MDPStartDateList = usp.MDPStartDates_().O2Conc
			Dim mdpStart As DateTime = mdpStartList.EarliestDate

			' An empty list also triggers this error, not just several dates.
			If mdpStartList.Count <> 1 Then
				RaiseMessage(SeverityLevel.Error, "BEM-0860", _
				  "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for NOx concentration. May not substitute missing NOx concentration data correctly.", _
				  "Key=" & o2MODC.Key)
				retVal = False
			End If

			' Adjust the substitution start date to account for the MDP start date. Currently we account for this by
			'	calculating a %PMA Start date and not substituting data prior to that date.
			If mdpStart > firstMODC99 Then
				If anyMODC99 Then
					RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Advanced, "BEM-0861", _
					  String.Format("Cannot substitute missing NOx concentration data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", mdpStart.ToString, firstMODC99.ToString), _
					  "Key=" & o2Value.Key)
				End If
				firstMODC99 = mdpStart
			End If

			'--------------------
			' Now get the O2 procedure and do the PMA and the missing data substitution
			'--------------------
			Dim usage As New O2ConcUsage(usp, qBegin, qEnd)
			' Substitution runs only when this basis is used for heat input or CO2. Otherwise the
			' method returns with only the MDP checks done.
			If (moistureBasis <> MoistureBasisType.Wet AndAlso (usage.IsO2DryUsedForHeatInput OrElse usage.IsO2DryUsedForCO2Conc)) OrElse _
			  (moistureBasis = MoistureBasisType.Wet AndAlso (usage.IsO2WetUsedForHeatInput OrElse usage.IsO2WetUsedForCO2Conc)) Then

				' Get the monitoring method and procedure.
				Dim mm As MonitoringMethodData = Nothing
				' Takes the first NOXS method with code DAHPF that is active between the
				' substitution start and the quarter end. A later match is ignored and reported
				' only when there is a MODC 99 hour.
				For Each mmI As MonitoringMethodData In usp.MonitoringMethodData()
					If mmI.ParameterCode = MethodParameterCodeType.NOXS Then
						If mmI.MonitoringMethodCode = MethodCodeType.DAHPF Then
							If mmI.BeginDateHour_() <= qEnd AndAlso mmI.EndDateHour_() >= firstMODC99 Then
								If mm Is Nothing Then
									mm = mmI
								Else
									' Already found another active method this quarter.
									'  Multiple methods not supported. Cannot give valid results for hours with a MODC 99.
									If anyMODC99 Then
										RaiseMessage(SeverityLevel.Warning, "BEM-0862", _
										  String.Format("Multiple monitoring methods are defined for Heat Input in the monitoring plan. Software is not prepared to handle multiple Heat Input emission monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause O2 concentration missing data substitution to be incorrect.", mm.BeginDateHour_(), mmI.BeginDateHour_()))
										retVal = False
									End If
								End If
							End If
						End If
					End If
				Next

				' Get the substitution procedure
				Dim substPrc As SubstituteDataCodeType = SubstituteDataCodeType.None
				' Without such a method nothing is substituted and the step fails.
				If mm Is Nothing Then
					RaiseMessage(SeverityLevel.Warning, "BEM-0863", "No Heat Rate monitoring method is defined in the monitoring plan. Can't substitute missing O2 concentration data.")
					Return False
				ElseIf mm.SubstituteDataCode = SubstituteDataCodeType.None Then
					' A blank substitute data code falls back to the SO2 procedure.
					substPrc = SubstituteDataCodeType.SO2
					RaiseMessage(SeverityLevel.Warning, "BEM-0864", "No substitute data code is defined for the Heat Rate monitoring method in the monitoring plan. Will assume that the standard 75 MDS routines should be used to substitute missing O2 concentration data.")
				Else
					substPrc = mm.SubstituteDataCode
				End If

				' Do the substitution.
				If substPrc = SubstituteDataCodeType.SO2 Then
					' Receives the MDP start date, not the adjusted start point, along with the
					' MODC 99 flag.
					retVal = retVal And DataSubst.PreparePMAAndSubstituteData_SO2_Rev75(mp, usp, reportKD.dpaUnitTime, _
					  o2PMA, o2Value, o2MODC, history, o2History, _
					  mdpStart, anyMODC99)
				Else
					RaiseMessage(SeverityLevel.Error, "BEM-0865", "Can't substitute missing O2 concentration data because the specified missing data procedure is not implemented or recognized.", _
					  "SubstituteDataCode=" & FirstEnumName(substPrc), _
					  "Key=" & o2Value.Key)
					retVal = False
				End If

			End If


			Return retVal
		End Function
		''' <summary>
		''' Marks operating hours MODC 46 and nulls their value so they are substituted later. This
		''' applies to every hour still at 99. It also applies to any other hour whose NOx ppm MODC
		''' is not QA, 200 percent, too high, too low or primary bypass.
		''' </summary>
		Private Shared Function Prepare2AssignMODC46ForMissingDataHoursOneO2(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal reportHourlyData As DPADictionary, ByVal reportKD As ReportKeysAndDPAs, _
		  ByVal dpaO2MODC As IDPANumeric, ByVal dpaO2Value As IDPANumeric, ByVal isO2Dry As Boolean) As Boolean

			Dim retVal As Boolean = True ' assume success

			Dim qBegin As DateTime = reportKD.dpaUnitTime.BeginDate
			Dim qEnd As DateTime = reportKD.dpaUnitTime.EndDate

			' Always false, so the NOx ppm MODC is read from the primary key, never from Sys2.
			Dim noxIsPB As Boolean = False

			Dim numInvalidO2 As Integer
			Dim numInvalidO2NOx As Integer
			For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1

				' Use only operating hours
				If reportKD.IsOpHour(i) Then

					' A null MODC reads as 0 here, not 99, so that hour is checked against NOx
					' instead.
					If CInt(dpaO2MODC.GetValue_Decimal(i).GetValueOrDefault) = MODCEnum.CEMMalfunction Then

						' Assign MODC 46 to hours with MODC 99
						dpaO2MODC.SetValue(i, 46)
						numInvalidO2 += 1

						' Set the data value to Null (so it will be substituted)
						dpaO2Value.SetValue(i, TermiteDecimal.Null)

					Else

						Dim noxppmMODC As MODCEnum
						' Called once per hour, so a missing NOx series raises its error for every
						' such hour.
						If Not GetNOxppmMODCForHour(mp, usp, reportHourlyData, isO2Dry, noxIsPB, dpaO2MODC.TimestampForIndex(i), noxppmMODC) Then
							' already reported error
							retVal = False
						ElseIf Not (MODCFunctions.IsMODCQAor200Percent(noxppmMODC) OrElse _
						   noxppmMODC = MODCEnum.PPMTooHigh OrElse noxppmMODC = MODCEnum.PPMTooLow OrElse noxppmMODC = MODCEnum.PrimaryBypassPort) Then
							' Assign MODC 46 to hours not having valid NOx rate
							dpaO2MODC.SetValue(i, 46)
							numInvalidO2NOx += 1

							' Set the data value to Null (so it will be substituted)
							dpaO2Value.SetValue(i, TermiteDecimal.Null)
						End If
					End If

				End If

			Next

			If numInvalidO2 > 0 Then
				RaiseMessage(SeverityLevel.Progress, "BEM-1160", _
				  String.Format("Reported O2 MODC 46 for {0} hours due to invalid O2.", numInvalidO2), _
				  "Key=" & dpaO2MODC.Key)
			End If
			If numInvalidO2NOx > 0 Then
				RaiseMessage(SeverityLevel.Progress, "BEM-1214", _
				  String.Format("Reported O2 MODC 46 for {0} hours due to invalid NOx ppm.", numInvalidO2NOx), _
				  "Key=" & dpaO2MODC.Key)
			End If

			Return retVal
		End Function
		''' <summary>
		''' Returns the NOx ppm MODC for one hour in noxppmMODC. The lookup happens only when this
		''' O2 basis is used for NOx rate and nothing else. In every other case the result stays QA,
		''' which leaves the O2 hour unchanged.
		''' </summary>
		Private Shared Function GetNOxppmMODCForHour(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal reportHourlyData As DPADictionary, ByVal isO2Dry As Boolean, _
		  ByVal usePBData As Boolean, ByVal tstamp As DateTime, ByRef noxppmMODC As MODCEnum) As Boolean

			Dim retVal As Boolean = True ' assume success

			Dim noxMODCSysKey As String = Nothing
			Dim noxMODCSysDPA As IDPANumeric = Nothing
			noxppmMODC = MODCEnum.QA

			'------------------------------------
			' Get the NOx ppm MODC for this hour.
			'------------------------------------
			' Use NOx MODC from hour if O2 is used for NOx rate only.
			Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(tstamp)

			If (isO2Dry AndAlso o2Usage.IsO2DryUsedForNOxRate AndAlso _
			  (Not (o2Usage.IsO2DryUsedForCO2Conc OrElse o2Usage.IsO2DryUsedForHeatInput OrElse o2Usage.IsO2DryUsedForSO2Rate))) OrElse _
			  (Not isO2Dry AndAlso o2Usage.IsO2WetUsedForNOxRate AndAlso _
			  (Not (o2Usage.IsO2WetUsedForCO2Conc OrElse o2Usage.IsO2WetUsedForHeatInput OrElse o2Usage.IsO2WetUsedForSO2Rate))) Then

				noxMODCSysKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_MODC)

				' if this is the primary bypass stack get the nox mon rate MODC system
				If usePBData Then
					noxMODCSysKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_MODC)
				End If
			End If

			' if we found a nox mon sys MODC key, retrieve the DPA
			If noxMODCSysKey IsNot Nothing Then
				noxMODCSysDPA = CType(reportHourlyData.ItemOrNothing(noxMODCSysKey), IDPANumeric)

				' verify the DPA was found
				If noxMODCSysDPA Is Nothing Then
					RaiseMessage(SeverityLevel.Error, "BEM-1215", _
					  "Cannot find NOx ppm MODC data; cannot determine whether MODC 46 should be reported for O2 MODC.", _
					  "Key=" & noxMODCSysKey)
					retVal = False
				Else
					' DPA was found. Get the value.
					noxppmMODC = CType(CInt(noxMODCSysDPA.GetValue_Decimal(tstamp).GetValueOrDefault), MODCEnum)
				End If
			End If
			Return retVal
		End Function

		''' <summary>
		''' A basis not used for anything else takes MODC 46 when the other basis has 46 in the same
		''' hour. Usage is evaluated per hour here, unlike the quarter-wide gate in the callers.
		''' </summary>
		Private Shared Function Prepare2AssignMODC46ForMissingDataHoursBothO2(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal reportKD As ReportKeysAndDPAs, ByVal dpaMODCDry As IDPANumeric, ByVal dpaMODCWet As IDPANumeric) As Boolean
			Dim retVal As Boolean = True ' assume success
			Dim numInvalidDry As Integer
			Dim numInvalidWet As Integer

			For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
				If reportKD.IsOpHour(i) Then
					Dim o2Usage As New O2ConcUsage(usp, reportKD.dpaUnitTime.TimestampForIndex(i))

					If o2Usage.IsUsedForMoisture Then
						' If dry data is not used, and wet is invalid, invalidate the dry data
						Dim dryMODC As MODCEnum = CType(CInt(dpaMODCDry.GetValue_Decimal(i).GetValueOrDefault), MODCEnum)
						Dim wetMODC As MODCEnum = CType(CInt(dpaMODCWet.GetValue_Decimal(i).GetValueOrDefault), MODCEnum)

						If Not o2Usage.IsO2DryUsedForCO2Conc AndAlso Not o2Usage.IsO2DryUsedForHeatInput AndAlso Not o2Usage.IsO2DryUsedForNOxRate AndAlso Not o2Usage.IsO2DryUsedForSO2Rate AndAlso _
						  wetMODC = MODCEnum.MissingConcentrationData46 Then

							' Assign MODC 46 to dry O2 hour
							dpaMODCDry.SetValue(i, 46)

							numInvalidDry += 1
						End If
						If Not o2Usage.IsO2WetUsedForCO2Conc AndAlso Not o2Usage.IsO2WetUsedForHeatInput AndAlso Not o2Usage.IsO2WetUsedForNOxRate AndAlso Not o2Usage.IsO2WetUsedForSO2Rate AndAlso _
						  dryMODC = MODCEnum.MissingConcentrationData46 Then

							' Assign MODC 46 to wet O2 hour
							dpaMODCWet.SetValue(i, 46)

							numInvalidWet += 1
						End If
					End If

				End If
			Next

			Return retVal
		End Function

		'------------------------------------
		' PrepareData3 - After Adjusted HI has been calculated, assign MODC 46 to hours that are missing
		'  1.  If NOx, SO2, or CO2 cannot be calculated because O2 is invalid (i.e., has MODC 99)
		'------------------------------------
		Public Shared Function PrepareData3(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary) As Boolean

			Dim retVal As Boolean = True	' assume success

			For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
				retVal = retVal And PrepareData3_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData)
			Next

			Return retVal
		End Function
		''' <summary>
		''' Runs after adjusted heat input is calculated and repeats the MODC 46 marking on the
		''' primary keys. It only changes series already in the dictionary and adds none, so
		''' SaveNewReportDPAs is not called.
		''' </summary>
		Private Shared Function PrepareData3_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
		  ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary) As Boolean

			Dim retVal As Boolean = True	' assume success

			Dim lastDateInQuarter As DateTime = GetLastDateTimeInQuarter(firstDateInQuarter)
			Dim usePBData As Boolean = False

			Dim usage As New O2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)

			' If it isn't used directly or indirectly for NOx or CO2 or HI, return success
			If Not (usage.IsUsedForNOxRate OrElse usage.IsUsedForCO2Conc OrElse usage.IsUsedForHeatInput OrElse usage.IsUsedForMoisture OrElse usage.IsUsedForSO2Rate) Then
				Return retVal
			End If

			Dim rkd As New ReportKeysAndDPAs

			' Get key strings and DPAs.

			retVal = retVal And rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, usePBData)

			If retVal Then
				If Not rkd.dpaUnitTime.IsAnyValueNonZero() Then
					' There is no operating time to consider. Skip the rest of the O2 processing.
					Return retVal
				End If

				' Unlike step 2, the 46 marking is skipped here for a basis used for heat input or
				' CO2.
				If Not (usage.IsO2DryUsedForHeatInput OrElse usage.IsO2DryUsedForCO2Conc) Then
					If usage.IsO2DryUsedForNOxRate OrElse usage.IsO2DryUsedForSO2Rate OrElse usage.IsUsedForMoisture Then
						If rkd.dpaDryMODC IsNot Nothing Then
							' Assign MODC 46 to operating hours that are missing data due to invalid O2 data
							retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursOneO2(mp, usp, reportHourlyData, rkd, _
							  rkd.dpaDryMODC, rkd.dpaDryValue, True)
						End If
					End If
				End If

				If Not (usage.IsO2WetUsedForHeatInput OrElse usage.IsO2WetUsedForCO2Conc) Then
					If usage.IsO2WetUsedForNOxRate OrElse usage.IsO2WetUsedForSO2Rate OrElse usage.IsUsedForMoisture Then
						If rkd.dpaWetMODC IsNot Nothing Then
							' Assign MODC 46 to operating hours that are missing data due to invalid O2 data
							retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursOneO2(mp, usp, reportHourlyData, rkd, _
							  rkd.dpaWetMODC, rkd.dpaWetValue, False)
						End If
					End If
				End If

				If usage.IsUsedForMoisture Then
					' Assign 46 to both unless it is needed for other reasons also.
					retVal = retVal And Prepare2AssignMODC46ForMissingDataHoursBothO2(mp, usp, rkd, rkd.dpaDryMODC, rkd.dpaWetMODC)
				End If

			End If

			'---------------------
			' Return success or failure
			'---------------------
			Return retVal
		End Function

#Region " RawKeysAndDPAs class "
		''' <summary>
		''' Raw hourly series for one location, looked up by key. Fields stay Nothing when their
		''' series is not found.
		''' </summary>
		Private Class RawKeysAndDPAs

			Public keyDryVMC As String
			Public keyDryVMC_OtherStack As String
			Public keyDryCID As String
			Public keyDryMID As String
			Public keyWetVMC As String
			Public keyWetVMC_OtherStack As String
			Public keyWetCID As String
			Public keyWetMID As String

			Public dpaDryVMC As IDPANumeric
			Public dpaDryVMC_OtherStack As IDPANumeric
			Public dpaDryCID As IDPA
			Public dpaDryMID As IDPA
			Public dpaWetVMC As IDPANumeric
			Public dpaWetVMC_OtherStack As IDPANumeric
			Public dpaWetCID As IDPA
			Public dpaWetMID As IDPA
			Public keyNOxRateMID As String
			Public dpaNOxRateMID As IDPA
			Public keyMoistureMID As String
			Public dpaMoistureMID As IDPA

			' Look up the raw DPAs 
			Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
			   ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean

				Dim retVal As Boolean = True	' assume success

				Dim lastDateInQuarter As DateTime = GetLastDateTimeInQuarter(firstDateInQuarter)

				' Get the raw DPA keys
				keyDryVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_VMC)
				keyDryVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_VMC_OtherStack)
				keyDryCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_CID)
				keyDryMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_MID)
				keyWetVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_VMC)
				keyWetVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_VMC_OtherStack)
				keyWetCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_CID)
				keyWetMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_MID)
				keyNOxRateMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID)
				keyMoistureMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_MID)

				' On the bypass run the two VMC keys trade places, so "this stack" reads the
				' other-stack series and the other stack reads the primary. PrepareO2CommonMODCs
				' then tests the bypass stack as down against the primary. The MID keys are not
				' swapped, and the CIDs come from the PB CID keys.
				If usePBData Then
					keyDryVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_VMC_OtherStack)
					keyDryVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_VMC)
					keyDryCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_PB_CID)
					keyWetVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_VMC_OtherStack)
					keyWetVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_VMC)
					keyWetCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_PB_CID)
				End If

				dpaDryVMC = CType(rawHourlyData.ItemOrNothing(keyDryVMC), IDPANumeric)
				dpaDryVMC_OtherStack = CType(rawHourlyData.ItemOrNothing(keyDryVMC_OtherStack), IDPANumeric)
				dpaDryCID = rawHourlyData.ItemOrNothing(keyDryCID)
				dpaDryMID = rawHourlyData.ItemOrNothing(keyDryMID)
				dpaWetVMC = CType(rawHourlyData.ItemOrNothing(keyWetVMC), IDPANumeric)
				dpaWetVMC_OtherStack = CType(rawHourlyData.ItemOrNothing(keyWetVMC_OtherStack), IDPANumeric)
				dpaWetCID = rawHourlyData.ItemOrNothing(keyWetCID)
				dpaWetMID = rawHourlyData.ItemOrNothing(keyWetMID)
				dpaNOxRateMID = rawHourlyData.ItemOrNothing(keyNOxRateMID)
				dpaMoistureMID = rawHourlyData.ItemOrNothing(keyMoistureMID)

				' Report error if raw data does not exist
				Dim dryO2Active As Boolean = usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.D)
				Dim wetO2Active As Boolean = usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.W)

				If dryO2Active Then
					' Missing raw data is an error only on the primary run; on the bypass run a
					' missing series is simply left as Nothing.
					If dpaDryVMC Is Nothing AndAlso Not usePBData Then
						RaiseMessage(SeverityLevel.Error, "BEM-0427", _
						  "Dry O2% VMC data does not exist.", _
						  "Key=" & keyDryVMC)
						retVal = False
					End If

					If dpaDryCID Is Nothing AndAlso Not usePBData Then
						RaiseMessage(SeverityLevel.Error, "BEM-0428", _
						  "Dry O2% CID data does not exist.", _
						  "Key=" & keyDryCID)
						retVal = False
					End If
				End If

				If wetO2Active Then
					If dpaWetVMC Is Nothing AndAlso Not usePBData Then
						RaiseMessage(SeverityLevel.Error, "BEM-0429", _
						  "Wet O2% VMC data does not exist.", _
						  "Key=" & keyWetVMC)
						retVal = False
					End If

					If dpaWetCID Is Nothing AndAlso Not usePBData Then
						RaiseMessage(SeverityLevel.Error, "BEM-0430", _
						  "Wet O2% CID data does not exist.", _
						  "Key=" & keyWetCID)
						retVal = False
					End If
				End If

				'----------------------------
				Return retVal	' report success
			End Function

		End Class
#End Region

#Region " ReportKeysAndDPAs class "

		''' <summary>
		''' Report hourly series for one location and one step. Setup must run before IsOpHour or
		''' SaveNewReportDPAs are used.
		''' </summary>
		Friend Class ReportKeysAndDPAs

			Public keyUnitTime As String

			Public keyDryCID As String
			Public keyDryMID As String
			Public keyDryValue As String
			Public keyDryMODC As String
			Public keyDryPMA As String

			Public keyWetCID As String
			Public keyWetMID As String
			Public keyWetValue As String
			Public keyWetMODC As String
			Public keyWetPMA As String


			Public dpaUnitTime As IDPANumeric

			Public dpaDryCID As IDPA
			Public dpaDryMID As IDPA
			Public dpaDryValue As IDPANumeric
			Public dpaDryMODC As IDPANumeric
			Public dpaDryPMA As IDPANumeric

			Public dpaWetCID As IDPA
			Public dpaWetMID As IDPA
			Public dpaWetValue As IDPANumeric
			Public dpaWetMODC As IDPANumeric
			Public dpaWetPMA As IDPANumeric

			Public keyNOxRateMODC As String
			Public dpaNOxRateMODC As IDPANumeric
			Public keyMoistureMODC As String
			Public dpaMoistureMODC As IDPANumeric
			Public keyCO2ConcMODC As String
			Public dpaCO2ConcMODC As IDPANumeric

			Private mReportHourlyData As DPADictionary
			Private mStepNumber As KDStep

			' True if the unit/stack operated during the hour at the given index
			Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
				Get
					' A null or zero operating time counts as a non-operating hour.
					Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
				End Get
			End Property

			' Look up the report DPAs. To lookup, keys are reconstructed.
			Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
			   ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, _
			   ByVal stepNumber As KDStep, ByVal usePBData As Boolean) As Boolean

				Dim retVal As Boolean = True	' assume success

				Dim lastDateInQuarter As DateTime = GetLastDateTimeInQuarter(firstDateInQuarter)

				' save the parameters into member variables
				mReportHourlyData = reportHourlyData
				mStepNumber = stepNumber

				' Check whether the dry and wet O2 components are active this quarter
				Dim dryO2Active As Boolean = usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.D)
				Dim wetO2Active As Boolean = usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.W)


				'-----------------------------------
				' To look up the DPAs, we need to reconstruct the keys 
				'-----------------------------------

				' Unit time
				keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time)

				' Dry oxygen concentration
				keyDryCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_CID)
				keyDryMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MID)
				keyDryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Value)
				keyDryMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MODC)
				keyDryPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_PMA)

				' Wet oxygen concentration
				keyWetCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_CID)
				keyWetMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_MID)
				keyWetValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Value)
				keyWetMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_MODC)
				keyWetPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_PMA)

				' For primary bypass, get the Sys2
				If usePBData Then
					keyDryCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_CID)
					keyDryMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_MID)
					keyDryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_Value)
					keyDryMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_MODC)
					keyDryPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_PMA)

					keyWetCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_CID)
					keyWetMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_MID)
					keyWetValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_Value)
					keyWetMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_MODC)
					keyWetPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_PMA)

				End If

				'-----------------------------------
				' Get the DPAs 
				'-----------------------------------
				dpaUnitTime = CType(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
				If dpaUnitTime Is Nothing Then
					RaiseMessage(SeverityLevel.Error, "BEM-0431", _
					  "Unit/stack op time data is missing. Can't prepare O2 data.", _
					  "Key=" & keyUnitTime)
					' Setup goes on after this error; the callers check the result before they use
					' dpaUnitTime.
					retVal = False
				End If

				' Dry O2
				dpaDryCID = reportHourlyData.ItemOrNothing(keyDryCID)
				dpaDryMID = reportHourlyData.ItemOrNothing(keyDryMID)
				dpaDryValue = CType(reportHourlyData.ItemOrNothing(keyDryValue), IDPANumeric)
				dpaDryMODC = CType(reportHourlyData.ItemOrNothing(keyDryMODC), IDPANumeric)
				' TryCast leaves the field Nothing when the stored item is not numeric, instead of
				' failing.
				dpaDryPMA = TryCast(reportHourlyData.ItemOrNothing(keyDryPMA), IDPANumeric)

				' Report error if report data already exists
				If stepNumber = KDStep.Step1_PreMDS Then
					If dryO2Active Then
						If dpaDryCID IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0432", _
							  "O2 dry CID data has already been prepared.", _
							  "Key=" & keyDryCID)
							retVal = False
						End If
						If dpaDryMID IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0884", _
							  "O2 dry MID data has already been prepared.", _
							  "Key=" & keyDryMID)
							retVal = False
						End If
						If dpaDryValue IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0433", _
							  "O2 dry data has already been prepared.", _
							  "Key=" & keyDryValue)
							retVal = False
						End If
						If dpaDryMODC IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0434", _
							  "O2 dry MODC data has already been prepared.", _
							  "Key=" & keyDryMODC)
							retVal = False
						End If
					End If
				End If

				' Wet O2
				dpaWetCID = reportHourlyData.ItemOrNothing(keyWetCID)
				dpaWetMID = reportHourlyData.ItemOrNothing(keyWetMID)
				dpaWetValue = CType(reportHourlyData.ItemOrNothing(keyWetValue), IDPANumeric)
				dpaWetMODC = CType(reportHourlyData.ItemOrNothing(keyWetMODC), IDPANumeric)
				dpaWetPMA = TryCast(reportHourlyData.ItemOrNothing(keyWetPMA), IDPANumeric)

				' Report error if report data already exists
				If stepNumber = KDStep.Step1_PreMDS Then
					If wetO2Active Then
						If dpaWetCID IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0435", _
							  "O2 Wet CID data has already been prepared.", _
							  "Key=" & keyWetCID)
							retVal = False
						End If
						If dpaWetMID IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0885", _
							  "O2 Wet MID data has already been prepared.", _
							  "Key=" & keyWetMID)
							retVal = False
						End If
						If dpaWetValue IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0436", _
							  "O2 Wet data has already been prepared.", _
							  "Key=" & keyWetValue)
							retVal = False
						End If
						If dpaWetMODC IsNot Nothing Then
							RaiseMessage(SeverityLevel.Error, "BEM-0437", _
							  "O2 Wet MODC data has already been prepared.", _
							  "Key=" & keyWetMODC)
							retVal = False
						End If
					End If
				End If

				' The NOx rate MODC is loaded only in steps 2 and 4, and only when nothing above
				' failed.
				If retVal AndAlso (stepNumber = KDStep.Step2_MDS OrElse stepNumber = KDStep.Step4_RecordPrep) Then
					keyNOxRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_MODC)
					dpaNOxRateMODC = CType(reportHourlyData.ItemOrNothing(keyNOxRateMODC), IDPANumeric)
				End If

				If retVal AndAlso stepNumber = KDStep.Step4_RecordPrep Then
					keyMoistureMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MODC)
					dpaMoistureMODC = TryCast(reportHourlyData.ItemOrNothing(keyMoistureMODC), IDPANumeric)

					keyCO2ConcMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC)
					dpaCO2ConcMODC = CType(reportHourlyData.ItemOrNothing(keyCO2ConcMODC), IDPANumeric)
				End If


				Return retVal	' report success
			End Function

			Public Sub SaveNewReportDPAs()
				' Step 1 adds the CID, MID, value and MODC series it created. Step 2 adds only the
				' PMA series, because value and MODC are changed in place in series already added.
				' Other steps add nothing.
				If mStepNumber = KDStep.Step1_PreMDS Then
					If dpaDryCID IsNot Nothing Then mReportHourlyData.Add(dpaDryCID.Key, dpaDryCID)
					If dpaDryMID IsNot Nothing Then mReportHourlyData.Add(dpaDryMID.Key, dpaDryMID)
					If dpaDryValue IsNot Nothing Then mReportHourlyData.Add(dpaDryValue.Key, dpaDryValue)
					If dpaDryMODC IsNot Nothing Then mReportHourlyData.Add(dpaDryMODC.Key, dpaDryMODC)

					If dpaWetCID IsNot Nothing Then mReportHourlyData.Add(dpaWetCID.Key, dpaWetCID)
					If dpaWetMID IsNot Nothing Then mReportHourlyData.Add(dpaWetMID.Key, dpaWetMID)
					If dpaWetValue IsNot Nothing Then mReportHourlyData.Add(dpaWetValue.Key, dpaWetValue)
					If dpaWetMODC IsNot Nothing Then mReportHourlyData.Add(dpaWetMODC.Key, dpaWetMODC)
				End If
				If mStepNumber = KDStep.Step2_MDS Then
					If dpaDryPMA IsNot Nothing Then mReportHourlyData.Add(dpaDryPMA.Key, dpaDryPMA)
					If dpaWetPMA IsNot Nothing Then mReportHourlyData.Add(dpaWetPMA.Key, dpaWetPMA)
				End If
			End Sub

		End Class

#End Region

	End Class

End Namespace
