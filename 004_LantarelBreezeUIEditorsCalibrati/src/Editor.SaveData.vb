' Writes pending calibration edits held in mUnsavedEdits back to their store, either as SQL UPDATE
' statements against an Access database or by saving each daily QA test through the DI wrapper.
' Both save paths copy the edited QA tests into a worklist and sort each test's edits by field.
' They apply the edits to the in-memory test through UpdateQATestValues, recompute fail flags with
' DetermineFails when a field that can change pass/fail was edited, and then remove the test from
' mUnsavedEdits. GetSQLUpdateEditsSubstring builds the SET clause used only by the Access path.
' Each path returns False if any step reports failure, and discards edits still pending after its
' loop.
Imports Lantarel.Common
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataImport.CalData

Partial Friend Class EditorData : Inherits UserControl

#Region "Save To Database"

	' SaveCalEdits_AccessDB
	' Assumes control validation was done prior to this method
	Private Function SaveCalEdits_AccessDB() As Boolean
		' Combined with And after each step, so a single failed statement makes the whole save
		' return False while later tests are still written.
		Dim result As Boolean = True
		Dim conn As IDbConnection = Nothing
		Dim query As String
		Dim progress As ProgressWindow = Nothing

		' Nothing pending is treated as success without opening the database.
		If Not mUnsavedEdits.HasEdits Then Return True

		' Must have a DIWrapper with DBs
		If mDI Is Nothing OrElse String.IsNullOrEmpty(mDI.SelectedDahs_DataDBName()) Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0014", "Cannot update calibration injections without a DI wrapper.")
			Return False
		End If

		' The progress window appears only above 25 pending items. Its maximum is that count, and
		' it is advanced per test by the test's edit count. Otherwise progress stays Nothing and
		' every progress call below is skipped.
		If mUnsavedEdits.Count > 25 Then
			progress = ProgressWindow.ShowNewProgressWindow(Me.ParentForm, mUnsavedEdits.Count, "Updating calibrations...")
		End If

		' The Finally block hides the progress window and closes the connection on every exit,
		' including the early Return when opening fails and any exception thrown inside.
		Try
		' Open the connection to the Access DB
		conn = MSJetDB.OpenDB(mDI.SelectedDahs_DataDBName)
		If conn Is Nothing Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0015", "Connection to database failed.")
			Return False
		End If

		' {0} takes a comma-separated SET list and {1} an injection record ID. Zero and upscale
		' changes therefore go out as separate statements, each aimed at its own Calibration row.
		query = "UPDATE Calibration SET {0} WHERE (CalibrationID={1});"
		' Copied into a separate list so the loop does not enumerate the collection that
		' mUnsavedEdits.Remove shrinks inside it.
		Dim qaTests As New List(Of IDailyQAData)
		For Each qaTest As IDailyQAData In mUnsavedEdits.EditedQATests
			qaTests.Add(qaTest)
		Next

		While qaTests.Count > 0
			' Tests that are not Access-backed are reported and skipped but stay in mUnsavedEdits,
			' which the check after the loop picks up.
			Dim qaTest As RawAccessDBDailyQAData = TryCast(qaTests(0), RawAccessDBDailyQAData)
			qaTests.RemoveAt(0)
			If qaTest Is Nothing Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0018", "Invalid typecast to RawDailyTestSummary class")
				Continue While
			End If

			Dim edits As ICollection(Of CalEdit) = mUnsavedEdits.QATestEdits(qaTest)

			' Create a query for the injection values to save
			Dim upscaleValues As New List(Of CalEdit)
			Dim zeroValues As New List(Of CalEdit)
			' upscaleFailsNeeded marks edits that require new upscale fail flags, and
			' zeroFailsNeeded marks edits that require new zero fail flags.
			Dim upscaleFailsNeeded As Boolean = False
			Dim zeroFailsNeeded As Boolean = False
			' Routes each edit to the injection row(s) it belongs to. CID, Online and
			' InstrumentSpan go to each level whose injection record exists, while cylinder fields
			' always go to upscale. Fields that can alter pass/fail also set the matching flag.
			' For example, an edit to Zero_ReferenceValue alone yields one zero UPDATE plus a zero
			' fail recalculation and no upscale statement.
			For Each edit As CalEdit In edits
				Select Case edit.EditField
					Case CalEditField.CID
						If qaTest.HasUpscaleInjectionRecord Then upscaleValues.Add(edit)
						If qaTest.HasZeroInjectionRecord Then zeroValues.Add(edit)

					Case CalEditField.CylinderExpiration
						upscaleValues.Add(edit)
						upscaleFailsNeeded = True

					Case CalEditField.CylinderGasTypeCode
						upscaleValues.Add(edit)

					Case CalEditField.CylinderID
						upscaleValues.Add(edit)

					Case CalEditField.CylinderVendor
						upscaleValues.Add(edit)

					Case CalEditField.InstrumentSpan
						If qaTest.HasUpscaleInjectionRecord() Then
							upscaleValues.Add(edit)
							upscaleFailsNeeded = True
						End If
						If qaTest.HasZeroInjectionRecord() Then
							zeroValues.Add(edit)
							zeroFailsNeeded = True
						End If

					Case CalEditField.Online
						If qaTest.HasUpscaleInjectionRecord() Then upscaleValues.Add(edit)
						If qaTest.HasZeroInjectionRecord() Then zeroValues.Add(edit)

					Case CalEditField.Upscale_InjectionTime
						upscaleValues.Add(edit)

					Case CalEditField.Upscale_ReferenceValue
						upscaleValues.Add(edit)
						upscaleFailsNeeded = True

					Case CalEditField.Zero_InjectionTime
						zeroValues.Add(edit)

					Case CalEditField.Zero_ReferenceValue
						zeroValues.Add(edit)
						zeroFailsNeeded = True
				End Select
			Next
			' Captured here so the progress bar can advance by this test's edit count once the
			' test is done.
			Dim numEditsTestProcessed As Integer = edits.Count

			Dim assignmentList As String
			Dim queryText As String
			' Apply the changes to the zero edits
			If zeroValues.Count > 0 Then
				' Query the zero values
				assignmentList = GetSQLUpdateEditsSubstring(zeroValues)
				queryText = String.Format(query, assignmentList, qaTest.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Zero))
				' An empty assignment list, e.g. when every edit held a value of the wrong type,
				' skips the statement, because the formatted query would have nothing after SET.
				If Not String.IsNullOrEmpty(assignmentList) Then result = result And MSJetDB.ExecuteNonQuerySQL(conn, queryText)
			End If

			' Apply the changes to the upscale edits
			If upscaleValues.Count > 0 Then
				assignmentList = GetSQLUpdateEditsSubstring(upscaleValues)
				queryText = String.Format(query, assignmentList, qaTest.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Upscale))
				If Not String.IsNullOrEmpty(assignmentList) Then result = result And MSJetDB.ExecuteNonQuerySQL(conn, queryText)
			End If

			' Update the qaTest object itself
			result = result And UpdateQATestValues(qaTest, edits)

			' DetermineFails fills these by reference. Nothing means no value to set, and only
			' members that received a value are written.
			Dim zFailBelow As Boolean? = Nothing
			Dim zFailAbove As Boolean? = Nothing
			Dim zAllowableDrift As Decimal? = Nothing
			Dim zFailExpired As Boolean? = Nothing
			' Determine what the fails would be
			If zeroFailsNeeded Then
				' Only the zero-level edits are passed here, whereas the DI-wrapper path passes
				' the test's full edit list.
				DetermineFails(qaTest, zeroValues, IDailyQAData.InjectionLevelEnum.Zero, zFailBelow, zFailAbove, zAllowableDrift, zFailExpired)

				' Apply the changes to the zero fails if any exist
				If (zFailBelow.HasValue OrElse zFailAbove.HasValue OrElse zAllowableDrift.HasValue) Then
					' The statement runs when below, above or drift has a value. An expired value
					' alone does not trigger a write, but it is included when another value does.
					assignmentList = GetSQLUpdateFailsSubstring(zFailBelow, zFailAbove, zAllowableDrift, zFailExpired)
					queryText = String.Format(query, assignmentList, qaTest.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Zero))
					' The database is written before the in-memory flags. If the statement fails,
					' result turns False but the object is still updated.
					result = result And MSJetDB.ExecuteNonQuerySQL(conn, queryText)

					' Apply the fails to the injection object
					If zFailBelow.HasValue Then qaTest.Injection_FailBelow(IDailyQAData.InjectionLevelEnum.Zero) = zFailBelow.Value
					If zFailAbove.HasValue Then qaTest.Injection_FailAbove(IDailyQAData.InjectionLevelEnum.Zero) = zFailAbove.Value
					If zAllowableDrift.HasValue Then qaTest.Injection_AllowableDrift(IDailyQAData.InjectionLevelEnum.Zero) = zAllowableDrift.Value
					If zFailExpired.HasValue Then qaTest.Injection_FailExpired(IDailyQAData.InjectionLevelEnum.Zero) = zFailExpired.Value
				End If
			End If


			Dim uFailBelow As Boolean? = Nothing
			Dim uFailAbove As Boolean? = Nothing
			Dim uAllowableDrift As Decimal? = Nothing
			Dim uFailExpired As Boolean? = Nothing
			' Determine what the fails would be for the upscale
			If upscaleFailsNeeded Then
				' Mirrors the zero block for the upscale row, using only the upscale-routed edits.
				DetermineFails(qaTest, upscaleValues, IDailyQAData.InjectionLevelEnum.Upscale, uFailBelow, uFailAbove, uAllowableDrift, uFailExpired)

				' Apply the changes to the upscale fails if any exist
				If (uFailBelow.HasValue OrElse uFailAbove.HasValue OrElse uAllowableDrift.HasValue) Then
					assignmentList = GetSQLUpdateFailsSubstring(uFailBelow, uFailAbove, uAllowableDrift, uFailExpired)
					queryText = String.Format(query, assignmentList, qaTest.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Upscale))
					result = result And MSJetDB.ExecuteNonQuerySQL(conn, queryText)

					' Apply the fails to the injection object
					If uFailBelow.HasValue Then qaTest.Injection_FailBelow(IDailyQAData.InjectionLevelEnum.Upscale) = uFailBelow.Value
					If uFailAbove.HasValue Then qaTest.Injection_FailAbove(IDailyQAData.InjectionLevelEnum.Upscale) = uFailAbove.Value
					If uAllowableDrift.HasValue Then qaTest.Injection_AllowableDrift(IDailyQAData.InjectionLevelEnum.Upscale) = uAllowableDrift.Value
					If uFailExpired.HasValue Then qaTest.Injection_FailExpired(IDailyQAData.InjectionLevelEnum.Upscale) = uFailExpired.Value
				End If
			End If


			' Removing each processed test is what lets the post-loop check detect tests that were
			' skipped.
			mUnsavedEdits.Remove(qaTest)

			If progress IsNot Nothing Then progress.Value += numEditsTestProcessed
		End While

		' Anything still pending here belongs to a test that could not be cast. The save is
		' reported as failed and those edits are dropped rather than kept.
		If mUnsavedEdits.Count > 0 Then
			result = False
			mUnsavedEdits.Clear()
		End If

		Finally
			If progress IsNot Nothing Then ProgressWindow.HideProgressWindow(progress)
			If conn IsNot Nothing Then conn.Close()
			conn = Nothing
		End Try

		Return result
	End Function


	''' <summary>
	''' Updates the DI wrapper daily QA test(s).
	''' Assumes control validation was done prior to this method
	''' </summary>
	Private Function SaveCalEdits_DIWrapper() As Boolean
		Dim result As Boolean = True
		Dim progress As ProgressWindow = Nothing

		If Not mUnsavedEdits.HasEdits Then Return True

		' Must have a DIWrapper
		If mDI Is Nothing Then
			' Only the wrapper itself is required here, with no database name check, since nothing
			' is written through a connection in this path.
			MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0019", "Cannot update Daily QA tests without a DI wrapper.")
			Return False
		End If

		' Same threshold and progress accounting as the Access path.
		If mUnsavedEdits.Count > 25 Then
			progress = ProgressWindow.ShowNewProgressWindow(Me.ParentForm, mUnsavedEdits.Count, "Updating calibrations...")
		End If

		' Worklist copy for the same reason as in the Access path: tests are removed from
		' mUnsavedEdits inside the loop.
		Dim qaTests As New List(Of IDailyQAData)
		For Each qaTest As IDailyQAData In mUnsavedEdits.EditedQATests
			qaTests.Add(qaTest)
		Next

		While qaTests.Count > 0
			' Only DI-wrapper-backed tests are processed; others are reported and left in
			' mUnsavedEdits.
			Dim qaTest As RawDIWrapperDailyQAData = TryCast(qaTests(0), RawDIWrapperDailyQAData)
			qaTests.RemoveAt(0)
			If qaTest Is Nothing Then
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0020", "Invalid typecast to RawDailyQAWrapper class")
				Continue While
			End If

			Dim edits As List(Of CalEdit) = mUnsavedEdits.QATestEdits(qaTest)

			Dim upscaleFailsNeeded As Boolean = False
			Dim zeroFailsNeeded As Boolean = False
			' Only decides which fail flags to recompute, since no SQL is built and the whole test
			' object is saved instead. CylinderExpiration and Upscale_ReferenceValue request
			' upscale fails without checking HasUpscaleInjectionRecord, while InstrumentSpan
			' checks each level.
			For Each edit As CalEdit In edits
				Select Case edit.EditField
					Case CalEditField.CylinderExpiration
						upscaleFailsNeeded = True

					Case CalEditField.InstrumentSpan
						If qaTest.HasUpscaleInjectionRecord Then
							upscaleFailsNeeded = True
						End If
						If qaTest.HasZeroInjectionRecord Then
							zeroFailsNeeded = True
						End If

					Case CalEditField.Upscale_ReferenceValue
						upscaleFailsNeeded = True

					Case CalEditField.Zero_ReferenceValue
						zeroFailsNeeded = True
				End Select
			Next
			Dim numEditsTestProcessed As Integer = edits.Count

			' Edit values are applied to the test before fails are determined and before
			' SaveDailyQATest persists it.
			result = result And UpdateQATestValues(qaTest, edits)

			Dim zFailBelow As Boolean? = Nothing
			Dim zFailAbove As Boolean? = Nothing
			Dim zAllowableDrift As Decimal? = Nothing
			Dim zFailExpired As Boolean? = Nothing

			' Get the new fail flags for the qaTest object itself
			If zeroFailsNeeded Then
				' Receives every edit for the test rather than a per-level subset.
				DetermineFails(qaTest, edits, IDailyQAData.InjectionLevelEnum.Zero, zFailBelow, zFailAbove, zAllowableDrift, zFailExpired)

				' Update the fail values on the injection object
				If zFailBelow.HasValue Then qaTest.Injection_FailBelow(IDailyQAData.InjectionLevelEnum.Zero) = zFailBelow.Value
				If zFailAbove.HasValue Then qaTest.Injection_FailAbove(IDailyQAData.InjectionLevelEnum.Zero) = zFailAbove.Value
				If zAllowableDrift.HasValue Then qaTest.Injection_AllowableDrift(IDailyQAData.InjectionLevelEnum.Zero) = zAllowableDrift.Value
				If zFailExpired.HasValue Then qaTest.Injection_FailExpired(IDailyQAData.InjectionLevelEnum.Zero) = zFailExpired.Value
			End If

			Dim uFailBelow As Boolean? = Nothing
			Dim uFailAbove As Boolean? = Nothing
			Dim uAllowableDrift As Decimal? = Nothing
			Dim uFailExpired As Boolean? = Nothing

			' Get the new fail flags for the qaTest object itself
			If upscaleFailsNeeded Then
				' Same as the zero block, for the upscale level.
				DetermineFails(qaTest, edits, IDailyQAData.InjectionLevelEnum.Upscale, uFailBelow, uFailAbove, uAllowableDrift, uFailExpired)

				' Update the fail values on the injection object
				If uFailBelow.HasValue Then qaTest.Injection_FailBelow(IDailyQAData.InjectionLevelEnum.Upscale) = uFailBelow.Value
				If uFailAbove.HasValue Then qaTest.Injection_FailAbove(IDailyQAData.InjectionLevelEnum.Upscale) = uFailAbove.Value
				If uAllowableDrift.HasValue Then qaTest.Injection_AllowableDrift(IDailyQAData.InjectionLevelEnum.Upscale) = uAllowableDrift.Value
				If uFailExpired.HasValue Then qaTest.Injection_FailExpired(IDailyQAData.InjectionLevelEnum.Upscale) = uFailExpired.Value
			End If

			' Save the Daily QA Test object
			result = result And SaveDailyQATest(qaTest, mDI)

			' Removal per test lets the check after the loop find tests that failed the cast.
			mUnsavedEdits.Remove(qaTest)
			If progress IsNot Nothing Then progress.Value += numEditsTestProcessed
		End While

		If mUnsavedEdits.Count > 0 Then
			result = False
			mUnsavedEdits.Clear()
		End If

		' Both early returns above happen before the window is created, so this is the only place
		' it needs hiding.
		If progress IsNot Nothing Then ProgressWindow.HideProgressWindow(progress)

		Return result
	End Function

	''' <summary>
	''' Creates the SQL Update command for the specified edits.
	''' </summary>
	''' <param name="edits">Edits to store in SQL Update command format.</param>
	''' <returns>Returns the SQL Update assignment statement for the input edits.</returns>
	Private Function GetSQLUpdateEditsSubstring(ByVal edits As List(Of CalEdit)) As String
		' An empty or Nothing list returns "", which callers treat as "send no statement".
		Dim updateSubString As String = ""
		If edits Is Nothing OrElse edits.Count = 0 Then Return updateSubString

		For Each edit As CalEdit In edits
			' A separator goes before each edit after the first one that produced text. The
			' EndsWith check avoids doubling it when an edit appended nothing. For example, A
			' writes "X = 1", B has a wrong-typed value, and C writes "Y = 2": the result is "X =
			' 1, Y = 2", not "X = 1, , Y = 2".
			If Not String.IsNullOrEmpty(updateSubString) AndAlso Not updateSubString.EndsWith(", ") Then updateSubString += ", "

			Select Case edit.EditField
				Case CalEditField.CID
					' For string fields, single quotes are doubled so a'b becomes 'a''b'. An empty
					' string writes NULL, and a non-string value adds nothing.
					If TypeOf edit.NewValue Is String Then
						If Not String.IsNullOrEmpty(edit.NewValue) Then
							updateSubString &= "CID" & " = '" & edit.NewValue.ToString.Replace("'", "''") & "'"
						Else
							updateSubString &= "CID" & " = NULL"
						End If
					End If

				' Both reference-value fields set the same RefValue column; the caller's WHERE
				' clause picks the row and so the level. Invariant culture keeps "." as the
				' decimal separator whatever the user's locale, so 12.5 never becomes 12,5.
				Case CalEditField.Zero_ReferenceValue, CalEditField.Upscale_ReferenceValue
					If IsNumeric(edit.NewValue) Then updateSubString &= "RefValue" & " = " & CDec(edit.NewValue).ToString(System.Globalization.CultureInfo.InvariantCulture)

				Case CalEditField.Online
					' Non-numeric values add nothing. CBool turns any nonzero number into True and
					' zero into False, which picks one of the two codes written to Online.
					If IsNumeric(edit.NewValue) Then
						If CBool(edit.NewValue) Then
							updateSubString &= "Online" & " = " & 14
						ElseIf Not CBool(edit.NewValue) Then
							updateSubString &= "Online" & " = " & 29
						Else
							updateSubString &= "Online" & " = NULL"
						End If
					End If

				Case CalEditField.InstrumentSpan
					If IsNumeric(edit.NewValue) Then updateSubString &= "InstrumentSpan" & " = " & CDec(edit.NewValue).ToString(System.Globalization.CultureInfo.InvariantCulture)

				Case CalEditField.Zero_InjectionTime, CalEditField.Upscale_InjectionTime
					' Jet date literals are wrapped in #. The fixed month-first pattern with
					' invariant culture keeps the literal independent of the user's regional date
					' settings.
					If IsDate(edit.NewValue) Then updateSubString &= "InjectionEndTStamp" & " = #" & CDate(edit.NewValue).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"

				Case CalEditField.CylinderVendor
					If TypeOf edit.NewValue Is String Then
						If Not String.IsNullOrEmpty(edit.NewValue) Then
							updateSubString &= "CylinderVendorID" & " = '" & edit.NewValue.ToString.Replace("'", "''") & "'"
						Else
							updateSubString &= "CylinderVendorID" & " = NULL"
						End If
					End If

				Case CalEditField.CylinderID
					If TypeOf edit.NewValue Is String Then
						If Not String.IsNullOrEmpty(edit.NewValue) Then
							updateSubString &= "CylinderID" & " = '" & edit.NewValue.ToString.Replace("'", "''") & "'"
						Else
							updateSubString &= "CylinderID" & " = NULL"
						End If
					End If

				Case CalEditField.CylinderExpiration
					' Nothing clears the expiration to NULL. A value that is neither Nothing nor a
					' date adds nothing.
					If edit.NewValue Is Nothing Then
						updateSubString &= "CylinderExpDate" & " = NULL"
					ElseIf IsDate(edit.NewValue) Then
						updateSubString &= "CylinderExpDate" & " = #" & CDate(edit.NewValue).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
					End If

				Case CalEditField.CylinderGasTypeCode
					If TypeOf edit.NewValue Is String Then
						If Not String.IsNullOrEmpty(edit.NewValue) Then
							updateSubString &= "GasTypeCode" & " = '" & edit.NewValue.ToString.Replace("'", "''") & "'"
						Else
							updateSubString &= "GasTypeCode" & " = NULL"
						End If
					End If
			End Select
		Next

		' Trims a separator left dangling when the final edits produced no text, e.g. "A = 1, "
		' becomes "A = 1".
		If updateSubString.EndsWith(", ") Then updateSubString = updateSubString.Substring(0, updateSubString.Length - 2)
		Return updateSubString
	End Function

	' UpdateQATestValues
	' Update the qaTest object itself
	Private Function UpdateQATestValues(ByVal qaTest As IDailyQAData, ByVal edits As ICollection(Of CalEdit)) As Boolean
		Dim result As Boolean = True

		' A Nothing test or an empty edit list is a no-op that reports success.
		If qaTest Is Nothing OrElse edits Is Nothing OrElse edits.Count = 0 Then Return True
		' Values that fail IsNumeric or IsDate are skipped silently, as the SQL builder also
		' writes nothing for them. String fields are set whenever the value is not Nothing, so an
		' empty string is stored as "" here while the Access statement writes NULL.
		For Each edit As CalEdit In edits
			Select Case edit.EditField
				Case CalEditField.CID
					If edit.NewValue Is Nothing Then Continue For
					If qaTest.HasZeroInjectionRecord Then qaTest.Injection_CID(IDailyQAData.InjectionLevelEnum.Zero) = edit.NewValue.ToString
					If qaTest.HasUpscaleInjectionRecord Then qaTest.Injection_CID(IDailyQAData.InjectionLevelEnum.Upscale) = edit.NewValue.ToString

				Case CalEditField.Zero_ReferenceValue
					If IsNumeric(edit.NewValue) Then qaTest.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero) = CDec(edit.NewValue)

				Case CalEditField.Upscale_ReferenceValue
					If IsNumeric(edit.NewValue) Then qaTest.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale) = CDec(edit.NewValue)

				Case CalEditField.InstrumentSpan
					If IsNumeric(edit.NewValue) Then qaTest.InstrumentSpan = CDec(edit.NewValue)

				Case CalEditField.Zero_InjectionTime
					If IsDate(edit.NewValue) Then qaTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero) = CDate(edit.NewValue)

				Case CalEditField.Upscale_InjectionTime
					If IsDate(edit.NewValue) Then qaTest.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale) = CDate(edit.NewValue)

				Case CalEditField.Online
					' Online is stored inverted: a nonzero value makes IsTestOffline False, and
					' zero makes it True.
					If IsNumeric(edit.NewValue) Then qaTest.IsTestOffline = Not CBool(edit.NewValue)

				Case CalEditField.CylinderVendor
					If edit.NewValue Is Nothing Then Continue For
					' Cylinder fields are only set on the upscale level, matching how the Access
					' path routes them to the upscale row.
					qaTest.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale) = edit.NewValue.ToString

				Case CalEditField.CylinderID
					If edit.NewValue Is Nothing Then Continue For
					qaTest.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale) = edit.NewValue.ToString

				Case CalEditField.CylinderExpiration
					If IsDate(edit.NewValue) Then
						qaTest.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale) = CDate(edit.NewValue)
					ElseIf edit.NewValue Is Nothing Then
						' Nothing clears the expiration, matching the NULL the SQL builder writes
						' for the same edit.
						qaTest.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale) = Nothing
					End If

				Case CalEditField.CylinderGasTypeCode
					If edit.NewValue Is Nothing Then Continue For
					qaTest.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale) = edit.NewValue.ToString
			End Select
		Next

		Return result
	End Function

#End Region


End Class
