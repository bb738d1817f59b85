' Checks the hourly UNIT.* configuration records against a monitoring plan over the window from
' firstTStamp to lastTStamp. The main routine walks every unit, stack and pipe in the plan and
' first works out from the plan which parameters that ID needs: load, control status, bypass, bins
' and fuel. For each parameter it looks the record up by ORIS code, ID and parameter. A record
' that is needed but missing raises an error and makes the result False. A record that is present
' but not needed raises a warning and has its parameter set to unknown, so it stays in the
' dictionary but its data is skipped. The F-factor and Subpart TTTT helpers run once per ID and
' follow the same pattern, and their results are ANDed into the overall result.
Imports Lantarel.Common.General
Imports XmlMp = Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.DataImport
Partial Public Class BreezeHourlyConfigLoader


#Region " Configuration records - no format errors "


	''' <summary>
	''' Returns False if any error-level check fails for any ID in the plan; warnings never change
	''' the result. success is never set back to True inside the loop, so one failing ID makes the
	''' whole call fail. The helper results are combined with the non-short-circuit And, so both
	''' helpers still run and raise their messages after an earlier failure. Records in the
	''' dictionary are changed in place through SetParameterToUnknown, so callers see the ignored
	''' parameters afterwards.
	''' </summary>
	Private Shared Function CheckRecords_Unit(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As XmlMp.MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
		Dim success As Boolean = True

		' found, record and expected are shared by every parameter check below; each check assigns
		' all three again before reading them.
		Dim found As Boolean
		Dim record As BreezeHourlyConfigRecord
		Dim expected As Boolean

		'---------------------------------------------------------------------------------------------
		' there should be a UNIT.* record for every usp, in the MP at firstTStamp or lastTStamp
		' (or any time in between, but *.* will takes care of that case), even when the plant does
		' not report data for the unit
		'---------------------------------------------------------------------------------------------
		Dim reportingNeedsNOxControl As Boolean = False
		' Both control flags and isLoadBased are declared outside the loop but reset at the top of
		' each iteration, so one ID's results never carry over to the next.
		Dim reportingNeedsSO2Control As Boolean = False

		Dim usp As XmlMp.IUnitStackPipe
		Dim isLoadBased As Boolean
		' Kept apart from expected because the UNIT.FLOWBYPASS check needs the NOx bypass answer
		' after expected has already been overwritten by the UNIT.SO2BYPASS check.
		Dim noxBypassExpected As Boolean
		' Each ID in the plan gets the full set of checks, whether or not the plant reports data
		' for it.
		For Each usp In mp.UnitsStacksPipes_
			reportingNeedsNOxControl = False
			reportingNeedsSO2Control = False
			isLoadBased = False
			' For a stack or pipe, unit stays Nothing until the inner loop finds the units
			' reporting to it.
			Dim unit As XmlMp.UnitData = Nothing
			If (usp.IsUnit_) Then
				unit = CType(usp, XmlMp.UnitData)
				isLoadBased = unit.IsLoadBased_
				' In a simplex plan the unit's own add-on controls anywhere in the window decide
				' whether control status records are needed.
				If mp.IsSimplex_ Then
					reportingNeedsNOxControl = unit.HasAddOnNOxControls_(firstTStamp, lastTStamp)
					reportingNeedsSO2Control = unit.HasAddOnSO2Controls_(firstTStamp, lastTStamp)

					'--------------------------------------------------------------------------
					' see if NOx emissions are *only* reported via AMD
					'	if AMD only, then no need for UNIT.NOXCONTROLSTATUS
					'--------------------------------------------------------------------------
					If (usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.AMD, firstTStamp, lastTStamp)) Then
						' Only the NOx flag is cleared here, and only when AMD is defined and
						' NOX_RATE is not. For example, a unit with add-on NOx controls that uses
						' AMD alone needs no UNIT.NOXCONTROLSTATUS; if one is present it gets
						' warning BDI-0416 and is ignored. The SO2 flag is left as set above.
						If Not usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.NOX_RATE, firstTStamp, lastTStamp) Then
							reportingNeedsNOxControl = False
						End If
					End If
				Else
					'----------------------------------------------------------
					' for complex plans, control is only for the unit *reporting* NOx/SO2
					'	- don't require UNIT.NOx/SO2CONTROLSTATUS unless unit/stack ID is
					'		directly mapped to a stack/pipe ID
					'----------------------------------------------------------
					Dim IDs As List(Of String) = mp.StackIDsForUnit_(usp.ID_, firstTStamp, lastTStamp)
					' A Nothing list and an empty list are treated the same: the unit is not
					' mapped to any stack in the window, so it reports for itself and its own
					' controls decide. A unit that is mapped to a stack keeps both flags False.
					If (IDs Is Nothing OrElse IDs.Count = 0) Then
						reportingNeedsNOxControl = unit.HasAddOnNOxControls_(firstTStamp, lastTStamp)
						reportingNeedsSO2Control = unit.HasAddOnSO2Controls_(firstTStamp, lastTStamp)
					End If
				End If
			Else
				'-----------------------------------------------------------
				' for a stack ID, there must be a NOX/SO2 Control Status record
				'	if there are *any* add-on controls on *any* of the units 
				'	*reporting* to that stack
				'-----------------------------------------------------------
				Dim usIsStackID As Boolean = UnitStackPipeIDFunctions.IsStackID(usp.ID_)
				' The flags for a stack or pipe are the OR over every unit reporting to it. For
				' example, if unit A is not load-based and unit B is, the stack counts as
				' load-based and needs UNIT.LOAD.
				Dim unitIDs As List(Of String) = mp.UnitIDsForStackPipe_(usp.ID_, firstTStamp, lastTStamp)
				' With no unit list, every flag stays False, so only UNIT.TIME and the
				' method-driven records can be required for this ID.
				If (unitIDs IsNot Nothing) Then
					For Each unitID As String In unitIDs
						unit = mp.FindUnit_(unitID)
						' Unit IDs that FindUnit_ cannot resolve are skipped without a message.
						If (unit IsNot Nothing) Then
							isLoadBased = isLoadBased OrElse unit.IsLoadBased_
							' Control flags are gathered only when IsStackID accepts the ID; for
							' any other ID they stay False even if its units have add-on controls.
							If usIsStackID Then
								' OrElse stops calling HasAddOnNOxControls_ once one unit has
								' returned True.
								reportingNeedsNOxControl = reportingNeedsNOxControl OrElse unit.HasAddOnNOxControls_(firstTStamp, lastTStamp)
								reportingNeedsSO2Control = reportingNeedsSO2Control OrElse unit.HasAddOnSO2Controls_(firstTStamp, lastTStamp)
							End If
						End If
					Next
				End If
			End If

			'------------------------------------------
			' check for UNIT.TIME
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Time)
			' UNIT.TIME is required for every ID, with no plan condition and no warning case.
			found = (record IsNot Nothing)
			If (Not found) Then
				' Error messages for missing records identify the ORIS code and ID, because there
				' is no record to name; the warnings below use the record's ItemName instead.
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0188", "UNIT.TIME is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			End If


			'------------------------------------------
			' check for UNIT.LOAD
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Load)
			found = (record IsNot Nothing)
			' Load-based status comes from the unit itself or, for a stack or pipe, from any unit
			' reporting to it.
			expected = isLoadBased	'needed for load-based units
			If (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0189", "The monitor plan indicates that unit is load-based but UNIT.LOAD is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0190", "A Breeze hourly UNIT.LOAD record is not needed for a non-load-based unit; record will be ignored.", _
					 "ItemName=" & record.ItemName)
				' A warning leaves success unchanged; only the parameter is cleared.
				record.SetParameterToUnknown()
			End If

			'------------------------------------------
			' check for UNIT.HIRATE
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_HIRate)
			found = (record IsNot Nothing)
			' Because expected is False here, any UNIT.HIRATE record that is present takes the
			' warning branch and is set to unknown.
			expected = False	'no longer needed

			If (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0191", "The monitor plan indicates that heat input rate is determined using a CEMS-based methodology, but UNIT.HIRATE is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0193", "Breeze is not prepared to handle a UNIT.HIRATE record; record will be ignored.", _
					 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			End If

			'------------------------------------------
			' check for UNIT.HIRATEFORMULAID
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_HIRateFormulaID)
			found = (record IsNot Nothing)
			' Because expected is False here, any UNIT.HIRATEFORMULAID record that is present is
			' warned about and set to unknown.
			expected = False	' no longer needed

			If (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0194", "The monitor plan indicates that heat input rate is determined using a CEMS-based methodology, but UNIT.HIRATEFORMULAID is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0196", "Breeze is not prepared to handle a UNIT.HIRATEFORMULAID record; record will be ignored.", _
					 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			End If

			'------------------------------------------
			' check for UNIT.HIRATEMID
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_HIRateMID)
			found = (record IsNot Nothing)
			' Because expected is False here, any UNIT.HIRATEMID record that is present is warned
			' about and set to unknown.
			expected = False	' no longer needed

			If (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0296", "The monitor plan indicates that heat input rate is determined using a CEMS-based methodology, but UNIT.HIRATEMID is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0298", "Breeze is not prepared to handle UNIT.HIRATEMID record, record will be ignored.", _
					 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			End If

			'------------------------------------------
			' check for UNIT.BIN
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Bin)
			found = (record IsNot Nothing)
			' UNIT.BIN is expected whenever the ID has an OP_BINS method in the window, whether or
			' not it is load-based.
			expected = usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.OP_BINS, firstTStamp, lastTStamp)

			' The load-based test only catches records that exist, so it wins over the OP_BINS
			' test when a record is present. A load-based ID that has OP_BINS but no record fails
			' this test and reaches the error at the next branch.
			If (found AndAlso isLoadBased) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0197", "A Breeze hourly UNIT.BIN record is not needed for a load-based unit; record will be ignored.", _
					 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			ElseIf (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0199", "The monitor plan indicates that operational bins are used for NOx data substitution for a non-load-based unit, but UNIT.BIN is missing from the Breeze hourly config records.", _
						 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0200", "A Breeze hourly UNIT.BIN record is not needed for a non-load-based unit that does not use " & _
					"op bins for missing data procedures; record will be ignored.", _
					"ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			End If

			'------------------------------------------
			' check for UNIT.FUEL
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Fuel)
			found = (record IsNot Nothing)
			' UNIT.FUEL is expected only when a FUEL_FLOW method is defined in the window.
			expected = usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.FUEL_FLOW, firstTStamp, lastTStamp)

			If (Not found AndAlso expected) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0201", "The monitor plan indicates that fuel-specific MPC/MER or NOx data substitution is used, but UNIT.FUEL is missing from the Breeze hourly config records.", _
						 String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found AndAlso (Not expected)) Then
				'---------------------------------------------------------
				' don't bother with record.MarkParamAsBad - data will just be skipped
				' - other record content *might* be usefull (demand to gross megawatts conversion)
				'---------------------------------------------------------
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0202", _
					 "A Breeze hourly UNIT.FUEL record is not needed for a unit that does not use fuel-specific data substitution or fuel-specific bypass MPC/MER. Record will be ignored.", _
					 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			ElseIf (found AndAlso expected) Then

				'-------------------------------------------------------------------------
				' if no gas/oil (fuel flow) then spec stuff from view 
				'	but there would be no MPC/MER or fuel-specific data substitution
				'-------------------------------------------------------------------------
				Dim hasNonGasOilFuel As Boolean = usp.IsNonGasOilFuelMissingDataDefaultDefined_(firstTStamp, lastTStamp)
				' The combination is an error only when a non-gas/oil missing-data default exists
				' and the record says FromFuel. The opposite mismatch, gas/oil only but not
				' FromFuel, is a high-display warning and leaves success unchanged.
				If (hasNonGasOilFuel AndAlso (record.DataSourceConstant = DataSourceConstantEnum.FromFuel)) Then
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0203", _
							"The monitor plan indicates that the unit combusts a non-gas/oil fuel, but UNIT.FUEL is FROMFUEL.", _
							"ItemName=" & record.ItemName)
					success = False
				ElseIf (Not hasNonGasOilFuel AndAlso (record.DataSourceConstant <> DataSourceConstantEnum.FromFuel)) Then
					MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.High, "BDI-0204", _
							"The monitor plan indicates that the unit only combusts gas/oil fuels, but UNIT.FUEL is not FROMFUEL. " & _
							"This record is probably incorrect. This record is correct only if the unit does not use Appendix D (rare).", _
							"ItemName=" & record.ItemName)
				End If
			End If

			'------------------------------------------
			' check for UNIT.NOXBYPASS
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxBypass)
			found = (record IsNot Nothing)	'bypass MPC/MER

			' NOx bypass is expected if any one of the four method categories is defined anywhere
			' in the window.
			noxBypassExpected = (usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.NO_APPENDIX_E_9_5, firstTStamp, lastTStamp) OrElse _
								  usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.MEASURED_HOURLY, firstTStamp, lastTStamp) OrElse _
								  usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.MEASURED_HOURLY_NO_FLOW, firstTStamp, lastTStamp) OrElse _
								  usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.LTFF_APPENDIX_D, firstTStamp, lastTStamp))
			expected = noxBypassExpected

			If (found AndAlso (Not expected)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0205", "A Breeze hourly UNIT.NOXBYPASS record is only needed for a unit that substitutes NOx MPC/MER during bypass hours.", _
						 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			ElseIf (Not found) Then
				If (expected) Then
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0206", "The monitor plan indicates that the unit uses NOx MPC/MER during bypass hours, but UNIT.NOXBYPASS is missing from the Breeze hourly config records.", _
							String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
					success = False
				End If
			End If

			'------------------------------------------
			' check for UNIT.SO2BYPASS
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_SO2Bypass)
			found = (record IsNot Nothing)	'bypass MPC

			' SO2 bypass is expected if either of the two method categories is defined in the
			' window.
			expected = (usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.NO_APPENDIX_E_9_4, firstTStamp, lastTStamp) OrElse _
								  usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.OP_RATE_CEMS, firstTStamp, lastTStamp))

			If (found AndAlso (Not expected)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0207", "A Breeze hourly UNIT.SO2BYPASS record is only needed for a unit that substitutes SO2 MPC during bypass hours.", _
						 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			ElseIf (Not found) Then
				If (expected) Then
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0208", "The monitor plan indicates that the unit uses SO2 MPC during bypass hours, but UNIT.SO2BYPASS is missing from the Breeze hourly config records.", _
							String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
					success = False
				End If
			End If

			'------------------------------------------
			' check for UNIT.FLOWBYPASS
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FlowBypass)
			found = (record IsNot Nothing)		'bypass MPF
			expected = False
			' Flow bypass is expected only if NOx bypass is expected and a primary FLOW system
			' exists at both ends of the window. For example, a FLOW system found at firstTStamp
			' but not at lastTStamp leaves expected False, so a present record is warned about and
			' a missing one is accepted.
			If (noxBypassExpected) Then
				Dim priFlow1 As XmlMp.MonitoringSystemData = usp.FindPrimaryMonSystem_(XmlMp.SystemTypeCodeType.FLOW, firstTStamp)
				Dim priFlow2 As XmlMp.MonitoringSystemData = usp.FindPrimaryMonSystem_(XmlMp.SystemTypeCodeType.FLOW, lastTStamp)
				If (priFlow1 IsNot Nothing) AndAlso (priFlow2 IsNot Nothing) Then
					expected = True
				End If

			End If

			If (found AndAlso (Not expected)) Then
				MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0209", "A Breeze hourly UNIT.FLOWBYPASS record is only needed for a unit that substitutes stack flow MPF during bypass hours.", _
						 "ItemName=" & record.ItemName)
				record.SetParameterToUnknown()
			ElseIf (Not found) Then
				If (expected) Then
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0210", "The monitor plan indicates that the unit (probably) uses stack flow MPF during bypass hours, but UNIT.FLOWBYPASS is missing from the Breeze hourly config records.", _
							String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
					success = False
				End If
			End If

			'------------------------------------------
			' check for UNIT.NOXCONTROLSTATUS
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxControlStatus)
			found = (record IsNot Nothing)
			' The warning code depends on whether the plan is simplex (BDI-0416) or complex
			' (BDI-0422); either way the parameter is cleared.
			If (found AndAlso (Not reportingNeedsNOxControl)) Then
				If (mp.IsSimplex_) Then
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0416", "A Breeze hourly UNIT.NOXCONTROLSTATUS record is only needed for a unit that has add-on NOx emission controls.", _
						 "ItemName=" & record.ItemName)
				Else
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0422", "A Breeze hourly UNIT.NOXCONTROLSTATUS record for a complex monitoring plan is needed only for the unit that reports NOx emissions.", _
						 "ItemName=" & record.ItemName)
				End If
				record.SetParameterToUnknown()
			ElseIf (Not found AndAlso reportingNeedsNOxControl) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0417", "The monitor plan indicates that the unit uses add-on NOx emission controls, but UNIT.NOXCONTROLSTATUS is missing from the Breeze hourly config records.", _
							String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
				success = False
			ElseIf (found) Then
				'20080528 - warn if reportingNeedsNOxControl (have controls) and
				'has NOX-A (MCR) formulas in place
				If (reportingNeedsNOxControl AndAlso usp.IsMonMethodDefined_(XmlMp.MonMethodCategory.NOX_RATE, firstTStamp, lastTStamp)) Then
					'at least MCR should be defined
					Dim defined As Boolean = False
					' The NOX default with "NFS" and the MCR operating condition is looked up
					' first at lastTStamp and then at firstTStamp; finding it at either end is
					' enough.
					If (usp.GetMonitoringDefault_(lastTStamp, XmlMp.DefaultParameterCodeType.NOX, "NFS", Nothing, XmlMp.OperatingConditionCodeType.MCR) IsNot Nothing) Then
						defined = True
					ElseIf (usp.GetMonitoringDefault_(firstTStamp, XmlMp.DefaultParameterCodeType.NOX, "NFS", Nothing, XmlMp.OperatingConditionCodeType.MCR) IsNot Nothing) Then
						defined = True
					End If
					If (Not defined) Then
						MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BDI-0591", "NOx MCR is not defined in the monitor plan. MCR is needed if " & _
							"availability is below 80%. If MCR is not defined, Breeze will use MER instead.", _
							String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
					End If
				End If
			End If

			'------------------------------------------
			' check for UNIT.SO2CONTROLSTATUS
			'------------------------------------------
			record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_SO2ControlStatus)
			found = (record IsNot Nothing)
			' Same pattern as NOx, with codes BDI-0419 and BDI-0423, but there is no MCR follow-up
			' when the record is present and needed.
			If (found AndAlso (Not reportingNeedsSO2Control)) Then
				If (mp.IsSimplex_) Then
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0419", "A Breeze hourly UNIT.SO2CONTROLSTATUS record is only needed for a unit that has SO2 emission controls.", _
						 "ItemName=" & record.ItemName)
				Else
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0423", "A Breeze hourly UNIT.SO2CONTROLSTATUS record for a complex monitoring plan is needed only for the unit that reports SO2 emissions.", _
						 "ItemName=" & record.ItemName)
				End If
				record.SetParameterToUnknown()
			ElseIf (Not found) Then
				' A missing UNIT.SO2CONTROLSTATUS is an error only when SO2 controls are needed;
				' otherwise nothing is raised.
				If (reportingNeedsSO2Control) Then
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0420", "The monitor plan indicates that the unit uses SO2 emission controls, but UNIT.SO2CONTROLSTATUS is missing from the Breeze hourly config records.", _
									String.Concat("ORIS=", mp.ORISCode_), String.Concat("USP ID=", usp.ID_))
					success = False
				End If
			End If


			'--------------------------------------------------
			' F-Factors
			'--------------------------------------------------
			success = success And CheckRecords_Unit_FFactors(records, mp, firstTStamp, lastTStamp, usp)

			'--------------------------------------------------
			' Subpart TTTT
			'--------------------------------------------------
			success = success And CheckRecords_Unit_SubpartTTTT(records, mp, firstTStamp, lastTStamp, usp)

		Next

		' The result is False if any ID failed any error-level check, including the ones in the
		' two helpers.
		Return success
	End Function

	''' <summary>
	''' Checks UNIT.FDFACTOR, UNIT.FCFACTOR and UNIT.FWFACTOR for one ID. Each factor is needed only
	''' when its formula category is defined in the window. The three checks are independent of each
	''' other, so all of them always run and each can add its own message.
	''' </summary>
	Private Shared Function CheckRecords_Unit_FFactors(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As XmlMp.MonitoringPlan, _
			ByVal firstTStamp As Date, ByVal lastTStamp As Date, ByVal usp As XmlMp.IUnitStackPipe) As Boolean
		Dim success As Boolean = True

		Dim found As Boolean
		Dim record As BreezeHourlyConfigRecord

		'------------------------------------------
		' check for UNIT.FDFACTOR
		'------------------------------------------
		Dim reportingNeedsFd As Boolean = usp.IsFormulaDefined_(XmlMp.FormulaCategory.FD_WET_WO_UBIASED_OXYGEN, firstTStamp, lastTStamp)
		Dim reportingNeedsFc As Boolean = usp.IsFormulaDefined_(XmlMp.FormulaCategory.FC_WET_WO_UBIASED_OXYGEN, firstTStamp, lastTStamp)
		Dim reportingNeedsFw As Boolean = usp.IsFormulaDefined_(XmlMp.FormulaCategory.FW_WET, firstTStamp, lastTStamp)

		record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FdFactor)
		found = (record IsNot Nothing)

		' In Visual Basic, Not binds tighter than And, so this reads as found And (Not
		' reportingNeedsFd). Both operands are always evaluated, which is harmless here because
		' they are plain Boolean values.
		If (found And Not reportingNeedsFd) Then
			'---------------------------------------------------------
			' don't bother with record.MarkParamAsBad - data will just be skipped
			' - other record content *might* be useful (demand to gross megawatts conversion)
			'---------------------------------------------------------
			MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0211", "A Breeze hourly UNIT.FDFACTOR record is only needed for a unit that uses an Fd-factor in calculations; record will be ignored.", _
					 "ItemName=" & record.ItemName)
			record.SetParameterToUnknown()
		ElseIf (Not found And reportingNeedsFd) Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0212", "The monitor plan indicates that the unit uses an Fd-factor in calculations, but UNIT.FDFACTOR is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("Unit ID=", usp.ID_))
			success = False
		End If

		'------------------------------------------
		' check for UNIT.FCFACTOR
		'------------------------------------------
		record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FcFactor)
		found = (record IsNot Nothing)

		' Same pattern as the Fd check: the warning leaves success unchanged and only clears the
		' parameter.
		If (found And Not reportingNeedsFc) Then
			'---------------------------------------------------------
			' don't bother with record.MarkParamAsBad - data will just be skipped
			' - other record content *might* be useful (demand to gross megawatts conversion)
			'---------------------------------------------------------
			MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0213", "A Breeze hourly UNIT.FCFACTOR record is only needed for a unit that uses an Fc-factor in calculations; record will be ignored.", _
					 "ItemName=" & record.ItemName)
			record.SetParameterToUnknown()
		ElseIf (Not found And reportingNeedsFc) Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0214", "The monitor plan indicates that the unit uses an Fc-factor in calculations, but UNIT.FCFACTOR is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("Unit ID=", usp.ID_))
			success = False
		End If

		'------------------------------------------
		' check for UNIT.FWFACTOR
		'------------------------------------------
		record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FwFactor)
		found = (record IsNot Nothing)

		' Same pattern again for the Fw factor.
		If (found And Not reportingNeedsFw) Then
			'---------------------------------------------------------
			' don't bother with record.MarkParamAsBad - data will just be skipped
			' - other record content *might* be useful (demand to gross megawatts conversion)
			'---------------------------------------------------------
			MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0215", "A Breeze hourly UNIT.FWFACTOR record is only needed for a unit that uses an Fw-factor in calculations; record will be ignored.", _
					 "ItemName=" & record.ItemName)
			record.SetParameterToUnknown()
		ElseIf (Not found And reportingNeedsFw) Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0216", "The monitor plan indicates that the unit uses an Fw-factor in calculations, but UNIT.FWFACTOR is missing from the Breeze hourly config records.", _
					 String.Concat("ORIS=", mp.ORISCode_), String.Concat("Unit ID=", usp.ID_))
			success = False
		End If

		' False only if at least one needed factor record is missing.
		Return success
	End Function

	''' <summary>
	''' Checks the UNIT.TTTTLIMIT and UNIT.TTTTSTART pair for one ID. Having neither is valid and
	''' returns True with no message. Having only one, or having both with the wrong content,
	''' returns False and clears the parameter on every record that is present. For example, a LIMIT
	''' record with no START record raises BDI-0538, and the LIMIT record is then set to unknown.
	''' </summary>
	Private Shared Function CheckRecords_Unit_SubpartTTTT(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As XmlMp.MonitoringPlan, _
			ByVal firstTStamp As Date, ByVal lastTStamp As Date, ByVal usp As XmlMp.IUnitStackPipe) As Boolean
		Dim success As Boolean = True

		Dim recTTTTLimit As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit)
		' Both lookups are done before any test so the Xor and the final cleanup can see both
		' records.
		Dim hasTTTTLimit As Boolean = (recTTTTLimit IsNot Nothing)

		Dim recTTTTStart As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart)
		Dim hasTTTTStart As Boolean = (recTTTTStart IsNot Nothing)

		'----------------------------------------
		' the two records MUST exist together, or not exist together
		' - and IF they exist, they both must have a lot of other properties
		'---------------------------------------
		If (hasTTTTLimit Xor hasTTTTStart) Then
			success = False
			' Under Xor exactly one of the two records exists, so exactly one of these two
			' messages is raised.
			If (hasTTTTLimit) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0538", "A Breeze hourly UNIT.TTTTLIMIT record exists, but a UNIT.TTTTSTART record is also required; " & _
				  "record will be ignored; cannot generate Subpart TTTT data.", _
				  "ItemName=" & recTTTTLimit.ItemName)
			End If
			If (hasTTTTStart) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0539", "A Breeze hourly UNIT.TTTTSTART record exists, but a UNIT.TTTTLIMIT record is also required; " & _
					 "record will be ignored; cannot generate Subpart TTTT data.", _
					 "ItemName=" & recTTTTStart.ItemName)
			End If
		ElseIf (hasTTTTLimit) Then		'and tttt start
			'success remains true

			'-------------
			' check format this time -
			' - proper content
			' - first of first month
			'---------------
			If (recTTTTLimit.DataSourceType <> DataSourceTypeEnum.Constant) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0540", "UNIT.TTTTLIMIT record does not specify a recognized constant; cannot generate Subpart TTTT data.", _
					"ItemName=" & recTTTTLimit.ItemName)
				success = False
			ElseIf (recTTTTLimit.DataSourceConstant <> DataSourceConstantEnum.CTOUT) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0541", "UNIT.TTTTLIMIT record does not specify a valid Subpart TTTT option; cannot generate Subpart TTTT data.", _
					"ItemName=" & recTTTTLimit.ItemName)
				success = False
			End If

			' The START checks run even when the LIMIT checks have failed, so one pass can report
			' problems with both records.
			If (recTTTTStart.DataSourceType <> DataSourceTypeEnum.Date) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0542", "UNIT.TTTTSTART record must specify a valid date; cannot generate Subpart TTTT data.", _
				 "ItemName=" & recTTTTStart.ItemName)
				success = False
			ElseIf (recTTTTStart.DataSourceDate.Day <> 1) Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0543", "UNIT.TTTTSTART record must specify the first day of a month.", _
				 "ItemName=" & recTTTTStart.ItemName)
				success = False
			End If
		End If

		' One bad record disables both. The Nothing tests are needed because in the Xor case one
		' of the records does not exist.
		If (Not success) Then
			If (recTTTTLimit IsNot Nothing) Then recTTTTLimit.SetParameterToUnknown()
			If (recTTTTStart IsNot Nothing) Then recTTTTStart.SetParameterToUnknown()
		End If

		' True when both records are absent, or when both are present with valid content.
		Return success
	End Function


#End Region


End Class

End Namespace
