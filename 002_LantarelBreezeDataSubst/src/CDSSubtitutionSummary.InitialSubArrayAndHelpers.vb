' Builds the initial substitution values used before enough history exists, and supplies helpers
' for the substitution summary: fuel status per index, the choice between raw and per-fuel data,
' range checks and small lookups. SetInitialSubArray reads the rule in _intSubRule and fills
' _dblaInitialSubValues and _intaInitialSubMODs in step, one value and one replace tag per slot.
' The NOx rules get one slot per load bin, built from the readings gathered in _dblaDataToAverage.
' The other listed rules get a single slot from _mdHourBeforeAfterAvg. FindFuelStatus reads the
' per-fuel series when any fuels are defined and the raw series otherwise, and CheckIndexRanges
' takes the same choice as a flag and measures against the matching series.
Imports CDSMessageRaising
Imports CDSDefs


Partial Public Class CDSSubtitutionSummary
#Region " Declarations "

#End Region
#Region " Private Subs & Functs "
	''' <summary>
	''' Rules not named in either outer Case leave both arrays untouched. dblFuelSpecMax, 9999
	''' unless given, fills any slot that has no data and is tagged MaxValueInitial.
	''' </summary>
	Private Sub SetInitialSubArray(Optional ByVal dblFuelSpecMax As Double = 9999)
		' MOP:  Initial Substitution Values
		Select Case _intSubRule
			Case CDSDefs.CDSSubstitutionRules.StandardSO2, _
				CDSDefs.CDSSubstitutionRules.StandardO2, _
				CDSDefs.CDSSubstitutionRules.CoFireSO2, _
				CDSDefs.CDSSubstitutionRules.NonCoFireSO2, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, _
				CDSDefs.CDSSubstitutionRules.COFireO2, _
				CDSDefs.CDSSubstitutionRules.NonCoFireO2, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, _
				CDSDefs.CDSSubstitutionRules.StandardHg

				Dim intCoRatingLimit As Integer
				Select Case _intSubRule
					Case CDSDefs.CDSSubstitutionRules.StandardSO2, _
						CDSDefs.CDSSubstitutionRules.StandardO2, _
						CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
						CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
						CDSDefs.CDSSubstitutionRules.StandardHg
						intCoRatingLimit = 0

						' Both arrays are jagged: the first index is the fuel row and the second
						' is the slot. The SO2, O2 and Hg rules keep a single row with a single
						' slot.
						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(0)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(0)

					Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, _
						CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
						intCoRatingLimit = 1

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(0)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(0)

					Case CDSDefs.CDSSubstitutionRules.CoFireSO2, _
						CDSDefs.CDSSubstitutionRules.COFireO2
						intCoRatingLimit = _intDefinedFuelCount

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(0)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(0)

					Case CDSDefs.CDSSubstitutionRules.NonCoFireSO2, _
						CDSDefs.CDSSubstitutionRules.NonCoFireO2
						intCoRatingLimit = _intDefinedFuelCount - 1

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(0)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(0)
				End Select

				' The one slot takes the before/after hour average. A value that already came from
				' a maximum is tagged MaxValueInitial so it stays marked as a maximum; anything
				' else is tagged Initial.
				For intFuelIndex As Integer = 0 To 0
					_dblaInitialSubValues(intFuelIndex)(0) = _mdHourBeforeAfterAvg.Value

					If _mdHourBeforeAfterAvg.ReplaceMethod = CDSDefs.CDSReplaceTags.MaxValue OrElse _
					  _mdHourBeforeAfterAvg.ReplaceMethod = CDSDefs.CDSReplaceTags.MaxValueInitial Then
						_intaInitialSubMODs(intFuelIndex)(0) = CDSDefs.CDSReplaceTags.MaxValueInitial
					Else
						_intaInitialSubMODs(intFuelIndex)(0) = CDSDefs.CDSReplaceTags.Initial
					End If
				Next
			Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
				CDSDefs.CDSSubstitutionRules.CoFireNOx, _
				CDSDefs.CDSSubstitutionRules.NonCoFireNOx, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, _
				CDSDefs.CDSSubstitutionRules.OpBinNOx, _
				CDSDefs.CDSSubstitutionRules.NonOpBinNOx
				' intCoRatingLimit is the last fuel row whose gathered readings are pooled into
				' the bin averages: 0 uses only the first row and 1 the first two. The co-fire
				' rules go up to _intDefinedFuelCount, so _intaDataToAvgCount and
				' _dblaDataToAverage must have rows up to that index.
				Dim intCoRatingLimit As Integer
				Select Case _intSubRule
					Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx
						intCoRatingLimit = 1
						' NOx rules keep one row with _intMaxBinLoad + 1 slots, one per load bin.
						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(_intMaxBinLoad)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(_intMaxBinLoad)

					Case CDSDefs.CDSSubstitutionRules.CoFireNOx
						intCoRatingLimit = _intDefinedFuelCount

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(_intMaxBinLoad)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(_intMaxBinLoad)

					Case CDSDefs.CDSSubstitutionRules.NonCoFireNOx
						intCoRatingLimit = _intDefinedFuelCount - 1

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(_intMaxBinLoad)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(_intMaxBinLoad)

					Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
						CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
						CDSDefs.CDSSubstitutionRules.OpBinNOx, _
						CDSDefs.CDSSubstitutionRules.NonOpBinNOx
						intCoRatingLimit = 0

						ReDim _dblaInitialSubValues(0)
						ReDim _dblaInitialSubValues(0)(_intMaxBinLoad)
						ReDim _intaInitialSubMODs(0)
						ReDim _intaInitialSubMODs(0)(_intMaxBinLoad)

				End Select

				Dim dblLoadAvg As Double
				' Each bin's value is the plain mean of every gathered reading in that bin across
				' the pooled fuel rows, not a mean of per-fuel means. Example: fuel 0 holds 40 and
				' 60 and fuel 1 holds 80 in bin 2, giving (40+60+80)/3 = 60, tagged Initial.
				For intHourOfLoad As Integer = 0 To _intMaxBinLoad
					dblLoadAvg = 0
					Dim intCountOfLoads As Integer = 0

					For intFuelIndex As Integer = 0 To intCoRatingLimit
						For intHourIterate As Integer = 0 To _intaDataToAvgCount(intFuelIndex)(intHourOfLoad) - 1
							dblLoadAvg += _dblaDataToAverage(intFuelIndex)(intHourOfLoad)(intHourIterate)
							intCountOfLoads += 1
						Next
					Next

					If intCountOfLoads > 0 Then
						dblLoadAvg /= intCountOfLoads

						For intFuelIndex As Integer = 0 To 0
							_dblaInitialSubValues(intFuelIndex)(intHourOfLoad) = dblLoadAvg
							_intaInitialSubMODs(intFuelIndex)(intHourOfLoad) = CDSDefs.CDSReplaceTags.Initial
						Next
					Else
						' A bin with no readings in any pooled row gets the fuel-spec maximum and
						' the MaxValueInitial tag.
						dblLoadAvg = dblFuelSpecMax

						For intFuelIndex As Integer = 0 To 0
							_dblaInitialSubValues(intFuelIndex)(intHourOfLoad) = dblLoadAvg
							_intaInitialSubMODs(intFuelIndex)(intHourOfLoad) = CDSDefs.CDSReplaceTags.MaxValueInitial
						Next
					End If
				Next

				Select Case _intSubRule
					Case CDSDefs.CDSSubstitutionRules.OpBinNOx, _
						CDSDefs.CDSSubstitutionRules.NonOpBinNOx
						' For the operating-bin rules, each bin with no readings in the first row
						' stays at the fuel-spec maximum.
						For intHourOfLoad As Integer = 0 To _intMaxBinLoad
							If _intaDataToAvgCount(0)(intHourOfLoad) = 0 Then
								_dblaInitialSubValues(0)(intHourOfLoad) = dblFuelSpecMax
								_intaInitialSubMODs(0)(intHourOfLoad) = CDSDefs.CDSReplaceTags.MaxValueInitial
							End If
						Next
					Case Else
						Dim intLoadMOD As Integer

						' The other NOx rules walk from the highest bin down, so an empty bin
						' copies the value and tag of the nearest higher bin that had data.
						' Example: counts for bins 0..3 of 2, 0, 0 and 5, with a bin 3 mean of 50,
						' make bins 2 and 1 equal 50 tagged Initial, while bin 0 keeps its own
						' mean. The top bin is the seed, so if it is empty, the empty bins below
						' it keep its maximum.
						dblLoadAvg = _dblaInitialSubValues(0)(_intMaxBinLoad)
						intLoadMOD = _intaInitialSubMODs(0)(_intMaxBinLoad)
						For intHourOfLoad As Integer = _intMaxBinLoad - 1 To 0 Step -1
							Dim intCountOfLoads As Integer = 0

							For intFuelIndex As Integer = 0 To intCoRatingLimit
								intCountOfLoads += _intaDataToAvgCount(intFuelIndex)(intHourOfLoad)
							Next

							If intCountOfLoads > 0 Then
								dblLoadAvg = _dblaInitialSubValues(0)(intHourOfLoad)
								intLoadMOD = _intaInitialSubMODs(0)(intHourOfLoad)
							Else
								For intFuelIndex As Integer = 0 To 0
									_dblaInitialSubValues(intFuelIndex)(intHourOfLoad) = dblLoadAvg
									_intaInitialSubMODs(0)(intHourOfLoad) = CType(intLoadMOD, CDSDefs.CDSReplaceTags)
								Next
							End If
						Next
				End Select
		End Select
	End Sub

	''' <summary>
	''' Builds a record whose Value names the fuel in effect at intTargetIndex: a fuel row index,
	''' CoFiredFuel, or -1 when the raw record is not tag-down. Validity is taken from the flags
	''' read. A missing record at the index is treated as a default CDSMonitorData.
	''' </summary>
	Private Function FindFuelStatus(ByVal intTargetIndex As Integer) As CDSMonitorData

		Dim mdFuel As New CDSMonitorData
		If _intDefinedFuelCount > 0 Then
			' The flag factors are defined by the DB, but the flags themselves will be derived.

			' The flags may interact, so the logic is not circular
			Dim mdTemp As CDSMonitorData = _mdaaFuelData(0).RetrieveByIndex(intTargetIndex)
			If mdTemp Is Nothing Then mdTemp = New CDSMonitorData
			mdFuel.Validity = mdTemp.Validity

			' The first fuel row seeds the result: not tag-down gives fuel 0, and tag-down gives
			' CoFiredFuel.
			If Not mdTemp.IsTagDown Then
				' No higher fuel rated flag is down.
				mdFuel.Value = 0
			Else
				mdFuel.Value = CoFiredFuel	' Co-fire flag is down.
			End If

			' Later fuel rows refine the result. When the result is tag-down and this row is not,
			' the row's index becomes the Value and the row's IsTagGood sets Validity to Good or
			' Invalid. When neither is tag-down, Value becomes CoFiredFuel and a not-good row
			' makes Validity Invalid. Any other pairing leaves the result unchanged, so later rows
			' can override earlier ones.
			For intIterate As Integer = 1 To _intDefinedFuelCount - 1
				mdTemp = _mdaaFuelData(intIterate).RetrieveByIndex(intTargetIndex)
				If mdTemp Is Nothing Then mdTemp = New CDSMonitorData
				If mdFuel.IsTagDown AndAlso Not mdTemp.IsTagDown Then
					If mdTemp.IsTagGood Then	' The fuel flag is down, but the control flag said the data is good,
						mdFuel.Validity = CDSDefs.CDSValidityTags.Good	' so the flag data overrides.
					Else
						mdFuel.Validity = CDSDefs.CDSValidityTags.Invalid ' Flag is invalid because there are control problems.
					End If

					mdFuel.Value = intIterate
				ElseIf Not mdFuel.IsTagDown AndAlso Not mdTemp.IsTagDown Then
					If Not mdTemp.IsTagGood Then mdFuel.Validity = CDSDefs.CDSValidityTags.Invalid
					mdFuel.Value = CoFiredFuel	' Multiple fuels are down, so this index indicates the start of a substitution period
				End If
			Next
		Else
			' Raw Data when no fuels are specified
			Dim mdTemp As CDSMonitorData = _mdaRawData.RetrieveByIndex(intTargetIndex)
			If mdTemp Is Nothing Then mdTemp = New CDSMonitorData
			mdFuel.Validity = mdTemp.Validity
			If Not mdTemp.IsTagDown Then
				mdFuel.Value = -1 ' Indicates that no coal flags are present
			Else
				mdFuel.Value = CoFiredFuel	' Basic Fuel flag is down.
			End If
		End If

		Return mdFuel
	End Function

	''' <summary>
	''' Raw data is used whenever a raw series is present, and also when no fuels are defined. Only
	''' a missing raw series together with a nonzero fuel count selects the fuel series.
	''' </summary>
	Private Function UseRawDataSetup() As Boolean
		If _mdaRawData IsNot Nothing Then Return True
		If _intDefinedFuelCount <> 0 Then Return False
		Return True
	End Function

	Private Function MaxInitialSubIndex() As Integer
		Select Case _intSubRule
			Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
				CDSDefs.CDSSubstitutionRules.StandardSO2, _
				CDSDefs.CDSSubstitutionRules.StandardO2, _
				CDSDefs.CDSSubstitutionRules.CoFireNOx, _
				CDSDefs.CDSSubstitutionRules.NonCoFireNOx, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, _
				CDSDefs.CDSSubstitutionRules.CoFireSO2, _
				CDSDefs.CDSSubstitutionRules.NonCoFireSO2, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, _
				CDSDefs.CDSSubstitutionRules.OpBinNOx, _
				CDSDefs.CDSSubstitutionRules.NonOpBinNOx, _
				CDSDefs.CDSSubstitutionRules.COFireO2, _
				CDSDefs.CDSSubstitutionRules.NonCoFireO2, _
				CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
				CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, _
				CDSDefs.CDSSubstitutionRules.StandardHg
				' These rules carry initial values for 3 × 8760 = 26,280 indexes from
				' certification onward (8760 is the hours in a 365-day year). For example,
				' CertIndex() = 100 gives a last index of 26,379. Any other rule has no initial
				' period past certification, so its limit is the index just before it.
				Return CertIndex() + 8760 * 3 - 1
			Case Else
				Return CertIndex() - 1
		End Select
	End Function

	''' <summary>
	''' Three-state result: Nothing when there is no status series, no record at the index, or a
	''' non-numeric value. Otherwise CBool gives False for zero and True for any other number.
	''' </summary>
	Private Function GetAddOnControlsStatus(ByVal intDataIndex As Integer) As Boolean?
		If _mdaAddOnControlsStatus IsNot Nothing Then
			Dim mdDataElement As CDSMonitorData = _mdaAddOnControlsStatus.RetrieveByIndex(intDataIndex)
			If mdDataElement IsNot Nothing AndAlso IsNumeric(mdDataElement.Value) Then
				Return CBool(mdDataElement.Value)
			End If
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Months 5 through 9 inclusive, May to September, count as ozone season; any other number,
	''' including out-of-range ones, does not.
	''' </summary>
	Private Function MonthIsOzoneSeason(ByVal intMonth As Integer) As Boolean
		Select Case intMonth
			Case 5 To 9
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Returns True only when every index from the date's index through index + intDataCount - 1
	''' lies in the chosen series. On the first failed check it raises a message and returns False.
	''' </summary>
	Private Function CheckIndexRanges(ByVal dtmTargetdate As Date, ByVal intDataCount As Integer, _
		ByVal blnUseRawData As Boolean) As Boolean
		Dim intIndex As Integer = DateToIndex(dtmTargetdate)

		' The certification check runs first and only as a warning. So when CertIndex() is zero or
		' more, a negative index is reported as pre-certification, and the below-range errors are
		' reached only for a negative CertIndex().
		If intIndex < CertIndex() Then
			RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S040", _
				"Requested index is prior to certification.  " & dtmTargetdate & " < " & CertDate & ".")
			Return False
		ElseIf intIndex < 0 Then
			If blnUseRawData Then
				RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S041", _
					"Index below range.  " & dtmTargetdate & " < " & _mdaRawData.StartTime & ".")
			Else
				RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S042", _
					"Index below range.  " & dtmTargetdate & " < " & _mdaaFuelData(0).StartTime & ".")
			End If
			Return False
		Else
			' The end check covers the whole span: index 10 with intDataCount 5 and DataCount 14
			' fails, since 10 + 5 - 1 = 14 is not below 14. A count of 0 or less never fails the
			' span check once the start index is in range.
			If blnUseRawData Then
				If intIndex >= _mdaRawData.DataCount Then
					RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S043", _
						"Index above range.  " & dtmTargetdate & " > " & _mdaRawData.EndTime & ".")
					Return False
				ElseIf intIndex + intDataCount - 1 >= _mdaRawData.DataCount Then
					RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S045", _
						"Index & Count above range.  " & dtmTargetdate & " to " & _
						dtmTargetdate.AddSeconds((intDataCount - 1) * _mdaRawData.SecondsInterval) & " > " & _mdaRawData.EndTime & ".")
					Return False
				End If
			Else
				If intIndex >= _mdaaFuelData(0).DataCount Then
					RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S046", _
						"Index above range.  " & dtmTargetdate & " > " & _mdaaFuelData(0).EndTime & ".")
					Return False
				ElseIf intIndex + intDataCount - 1 >= _mdaaFuelData(0).DataCount Then
					RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S047", _
						"Index & Count above range.  " & dtmTargetdate & " to " & _
						dtmTargetdate.AddSeconds((intDataCount - 1) * _mdaaFuelData(0).SecondsInterval) & " > " & _mdaaFuelData(0).EndTime & ".")
					Return False
				End If
			End If
			Return True
		End If
	End Function
#End Region

End Class
