' Recomputes calibration drift-test pass/fail results from pending edits, and deletes calibration
' injections the user has flagged as duplicates. DetermineFails merges a test's edited reference
' value, span and cylinder expiration with its stored values. It then derives an allowable drift
' from the component type and span units, and reports only the results that differ from what is
' stored. GetSQLUpdateFailsSubstring turns such results into a comma-separated assignment list.
' The delete button handler validates, asks for confirmation and saves pending edits. It then
' deletes flagged zero and upscale injections by a path chosen from the data interface's COM
' version, either direct SQL against an Access file or per-record wrapper calls, and finally
' raises RecheckConflictsClicked.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.DataImport
Imports Microsoft.VisualBasic
Imports Xceed.Grid
Imports System.Linq
Imports Lantarel.Breeze.XmlMonPlan
Imports CalData = Lantarel.Breeze.DataImport.CalData

Partial Friend Class EditorData
    Inherits System.Windows.Forms.UserControl

#Region "Members"

#End Region

#Region "ParentData"

    Public Delegate Sub RecheckConflictsClickedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Interface"
#Region "Dup Buttons"
    ''' <summary>
    ''' Determine the fails for this QA test given the edits in the list. Sets the fail result variables to Nothing in the event that there's no change.
    ''' </summary>
    Private Sub DetermineFails(ByVal qaTest As IDailyQAData, ByVal edits As List(Of CalEdit), ByVal injLvl As IDailyQAData.InjectionLevelEnum, ByRef failBelow As Nullable(Of Boolean), ByRef failAbove As Nullable(Of Boolean), ByRef failLimit As Nullable(Of Decimal), ByRef failCylExpired As Nullable(Of Boolean))
        ' The test must have a component ID whose unit-stack-pipe and component both resolve.
        ' Otherwise it returns at once, and every ByRef output keeps whatever the caller passed in
        ' rather than being set to Nothing.
        If (qaTest Is Nothing) OrElse (String.IsNullOrEmpty(qaTest.CID)) Then Exit Sub
        Dim usp As IUnitStackPipe = mMP.FindUnitStackPipe_(qaTest.USPID)
        Dim comp As ComponentData = Nothing
        If usp IsNot Nothing Then comp = usp.FindComponent_(qaTest.CID)
        If comp Is Nothing Then Exit Sub

        Dim measVal As Nullable(Of Decimal) = qaTest.Injection_MeasuredValue(injLvl)
        Dim refVal As Nullable(Of Decimal) = Nothing
        Dim span As Nullable(Of Decimal) = Nothing
        Dim allowableDrift As Nullable(Of Decimal) = Nothing
        Dim cylExp As Nullable(Of DateTime) = Nothing

        ' Edits override stored values, and when several edits target the same field the last one
        ' wins. A zero reference edit is ignored at the upscale level and an upscale reference
        ' edit at the zero level, so each level sees only its own reference value.
        For Each edit In edits
            Select Case edit.EditField
                Case CalEditField.Upscale_ReferenceValue
                    If IsNumeric(edit.NewValue) AndAlso (injLvl <> IDailyQAData.InjectionLevelEnum.Zero) Then refVal = CDec(edit.NewValue)
                Case CalEditField.Zero_ReferenceValue
                    If IsNumeric(edit.NewValue) AndAlso (injLvl <> IDailyQAData.InjectionLevelEnum.Upscale) Then refVal = CDec(edit.NewValue)
                Case CalEditField.InstrumentSpan
                    If IsNumeric(edit.NewValue) Then span = CDec(edit.NewValue)
                Case CalEditField.CylinderExpiration
                    If IsDate(edit.NewValue) Then cylExp = CDate(edit.NewValue)
                Case CalEditField.Online
                Case CalEditField.Zero_InjectionTime
            End Select
        Next

        ' Fields with no usable edit fall back to the test's stored values, so an unedited test is
        ' simply rechecked against its own data.
        If Not refVal.HasValue Then refVal = qaTest.Injection_ReferenceValue(injLvl)
        If Not span.HasValue Then span = qaTest.InstrumentSpan
        If Not cylExp.HasValue Then cylExp = qaTest.Cylinder_Expiration(injLvl)

        ' A missing reference, measured value or cylinder expiration ends the check, leaving the
        ' outputs untouched.
        If (refVal Is Nothing) OrElse (measVal Is Nothing) OrElse (cylExp Is Nothing) Then Exit Sub
        ' Interference tests may continue without a span; every other test needs one.
        If (qaTest.IsInterferenceTest = False) AndAlso (span Is Nothing) Then Exit Sub

        ' Results start as passing. Component types not matched below keep both drift flags False
        ' and no allowable drift.
        Dim failsAbove As Boolean = False
        Dim failsBelow As Boolean = False
        Dim failsCylExp As Boolean = False

        Select Case comp.ComponentTypeCode
            Case ComponentTypeCodeType.NOX, ComponentTypeCodeType.SO2
                ' The allowable drift scales with span: span 300 gives 0.05×300 = 15, span 100
                ' gives 10, and span 40 gives 5. The difference is rounded to one decimal away
                ' from zero before comparing. With ref 100 and measured 110.06, the difference
                ' 10.06 becomes 10.1, which exceeds 10 and fails above.
                If span > 200 Then
                    allowableDrift = 0.05D * span.Value
                ElseIf span > 50 Then
                    allowableDrift = 10
                Else
                    allowableDrift = 5
                End If
                failsAbove = Math.Round(measVal.Value - refVal.Value, 1, MidpointRounding.AwayFromZero) > allowableDrift.Value
                failsBelow = Math.Round(refVal.Value - measVal.Value, 1, MidpointRounding.AwayFromZero) > allowableDrift.Value

            ' CO2 and O2 use a fixed limit of 1 on the difference rounded to one decimal.
            Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.O2
                allowableDrift = 1
                failsAbove = Math.Round(measVal.Value - refVal.Value, 1, MidpointRounding.AwayFromZero) > allowableDrift.Value
                failsBelow = Math.Round(refVal.Value - measVal.Value, 1, MidpointRounding.AwayFromZero) > allowableDrift.Value

            Case ComponentTypeCodeType.PM
                allowableDrift = 8
                ' PM compares the drift as a whole-number percentage of span against 8. Ref 500,
                ' measured 540 and span 500 give 40×100/500 = 8, which is not greater than 8, so
                ' the test passes. A missing or zero span leaves both flags False.
                If span.HasValue AndAlso (span.Value <> 0) Then
                    failsAbove = Math.Round((measVal.Value - refVal.Value) * 100 / span.Value, 0, MidpointRounding.AwayFromZero) > allowableDrift.Value
                    failsBelow = Math.Round((refVal.Value - measVal.Value) * 100 / span.Value, 0, MidpointRounding.AwayFromZero) > allowableDrift.Value
                End If

            Case ComponentTypeCodeType.FLOW, ComponentTypeCodeType.HG
                ' The spans in effect at the test's record time decide which unit branch applies
                ' below.
                Dim spans As List(Of MonitoringSpanData) = usp.FindSpans_(qaTest.CID, qaTest.RecordTime)
                Dim monSpan As MonitoringSpanData = Nothing
                If spans IsNot Nothing Then
                    'Take the last span in the list
                    For Each monSpan In spans
                    Next
                End If

                ' Interference tests take their allowable drift and fail flags from stored values
                ' and skip the unit branch, so those results come out unchanged.
                If qaTest.IsInterferenceTest Then
                    monSpan = Nothing
                    allowableDrift = qaTest.Injection_AllowableDrift(injLvl)
                    failsAbove = qaTest.Injection_FailAbove(injLvl)
                    failsBelow = qaTest.Injection_FailBelow(injLvl)
                End If

                If monSpan IsNot Nothing Then
                    Select Case monSpan.SpanUnitsOfMeasureCode
                        Case SpanUnitsOfMeasureCodeType.LBMMBTU
                            ' LBMMBTU uses the larger of 0.02 and 6% of span: span 0.5 gives 0.03,
                            ' while span 0.2 gives 0.012, so 0.02 stays. Differences are rounded
                            ' to three decimals.
                            allowableDrift = 0.02D
                            If span.HasValue AndAlso (0.06 * span.Value > allowableDrift.Value) Then
                                allowableDrift = 0.06D * span.Value
                            End If
                            failsAbove = Math.Round(measVal.Value - refVal.Value, 3, MidpointRounding.AwayFromZero) > allowableDrift.Value
                            failsBelow = Math.Round(refVal.Value - measVal.Value, 3, MidpointRounding.AwayFromZero) > allowableDrift.Value
                        Case SpanUnitsOfMeasureCodeType.PPM, SpanUnitsOfMeasureCodeType.PPMV
                            allowableDrift = 0.06D * span.Value
                            failsAbove = Math.Round(measVal.Value - refVal.Value, 0, MidpointRounding.AwayFromZero) > allowableDrift.Value
                            failsBelow = Math.Round(refVal.Value - measVal.Value, 0, MidpointRounding.AwayFromZero) > allowableDrift.Value
                        Case SpanUnitsOfMeasureCodeType.UGSCM, SpanUnitsOfMeasureCodeType.UGWSCM
                            allowableDrift = 0.06D * span.Value
                            failsAbove = Math.Round(measVal.Value - refVal.Value, 3, MidpointRounding.AwayFromZero) > allowableDrift.Value
                            failsBelow = Math.Round(refVal.Value - measVal.Value, 3, MidpointRounding.AwayFromZero) > allowableDrift.Value
                        Case SpanUnitsOfMeasureCodeType.ACFH, SpanUnitsOfMeasureCodeType.SCFH
                            allowableDrift = 0.06D * span.Value
                            ' The difference is rounded to the nearest thousand before comparing.
                            ' Against 6% of a 20,000 span (1,200), a difference of 1,499 becomes
                            ' 1,000 and passes, while 1,500 becomes 2,000 and fails.
                            failsAbove = Math.Round((measVal.Value - refVal.Value) / 1000, 0, MidpointRounding.AwayFromZero) * 1000 > allowableDrift.Value
                            failsBelow = Math.Round((refVal.Value - measVal.Value) / 1000, 0, MidpointRounding.AwayFromZero) * 1000 > allowableDrift.Value
                        ' Unlisted units compare the raw, unrounded difference against 6% of span.
                        Case Else
                            allowableDrift = 0.06D * span.Value
                            failsAbove = (measVal.Value - refVal.Value) > allowableDrift.Value
                            failsBelow = (refVal.Value - measVal.Value) > allowableDrift.Value
                    End Select
                End If

            Case Else
        End Select

        ' Expiry uses the edited expiration when one was given, and fails when the test was
        ' recorded after it.
        failsCylExp = qaTest.RecordTime > cylExp.Value

        ' Each output is set only when the new result differs from the stored one. Nothing means
        ' the stored value stands, so an update can carry just the changed fields.
        If qaTest.Injection_FailAbove(injLvl) <> failsAbove Then
            failAbove = failsAbove
        Else
            failAbove = Nothing
        End If

        If qaTest.Injection_FailBelow(injLvl) <> failsBelow Then
            failBelow = failsBelow
        Else
            failBelow = Nothing
        End If

        ' A new limit is reported only when both the computed and the stored allowable drift exist
        ' and differ.
        If allowableDrift.HasValue AndAlso (qaTest.Injection_AllowableDrift(injLvl).HasValue) Then
            If allowableDrift.Value <> qaTest.Injection_AllowableDrift(injLvl).Value Then
                failLimit = allowableDrift.Value
            Else : failLimit = Nothing
            End If

        Else : failLimit = Nothing
        End If


        ' An expiry change is reported only for levels with a stored cylinder expiration. The Exit
        ' Sub keeps the final assignment from overwriting it.
        If qaTest.Cylinder_Expiration(injLvl).HasValue Then
            If qaTest.Injection_FailExpired(injLvl) <> failsCylExp Then
                failCylExpired = failsCylExp
                Exit Sub
            End If
        End If
        failCylExpired = Nothing

    End Sub

    ''' <summary>
    ''' Skips results that are Nothing and puts ", " only between present parts; if all four are
    ''' Nothing it returns an empty string. For example, failAbove True and failLimit 7.5 give
    ''' "FailAbove = True, AllowableDrift = 7.5".
    ''' </summary>
    Private Function GetSQLUpdateFailsSubstring(ByVal failBelow As Nullable(Of Boolean), ByVal failAbove As Nullable(Of Boolean), ByVal failLimit As Nullable(Of Decimal), ByVal failCylExpiration As Nullable(Of Boolean)) As String
        Dim sReturn As String = ""


        If failBelow.HasValue Then
            sReturn = sReturn & "FailBelow = " & failBelow.Value.ToString
        End If

        If failAbove.HasValue Then
            If Not String.IsNullOrEmpty(sReturn) Then
                sReturn = sReturn & ", "
            End If
            sReturn = sReturn & "FailAbove = " & failAbove.Value.ToString
        End If


        If failLimit.HasValue Then
            If Not String.IsNullOrEmpty(sReturn) Then
                sReturn = sReturn & ", "
            End If
            ' Invariant culture keeps a dot as the decimal separator in any locale, so the number
            ' reads the same in the SQL text.
            sReturn = sReturn & "AllowableDrift = " & failLimit.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If


        If failCylExpiration.HasValue Then
            If Not String.IsNullOrEmpty(sReturn) Then
                sReturn = sReturn & ", "
            End If
            sReturn = sReturn & "FailExpiredCylinder = " & failCylExpiration.Value.ToString
        End If

        Return sReturn

    End Function


    Private Sub ButtonDeleteDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDeleteDuplicate.Click
        ' Validation runs before the unsaved-edit count is read and before the save below.
        Me.ValidateChildren()

        Dim msg As String = "Proceeding with this operation will delete those calibrations marked as duplicates from the CeDAR database."
        If mUnsavedEdits.Count > 0 Then
            msg = "Proceeding with this operation will save any changes and delete those calibrations marked as duplicates?"
        End If

        ' Cancel leaves the data untouched and raises no event.
        If MsgBox(msg, MsgBoxStyle.Exclamation Or (MsgBoxStyle.OkCancel Or MsgBoxStyle.Question), Application.ProductName) = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        Me.UseWaitCursor = True

        IgnoreChanges_Increment()
        ' VB's And evaluates both sides, so the deletion runs even if saving fails; status is True
        ' only when both succeed.
        Dim status As Boolean = SaveCalEdits() And DeleteDuplicateInjections()
        IgnoreChanges_Decrement()

        Me.UseWaitCursor = False

        If Not status Then
            MsgBox("Some records may not have been deleted.", , Application.ProductName)
        End If

        ' Raised after every confirmed run, including partial failures, so that listeners recheck
        ' conflicts against the changed data.
        RaiseEvent RecheckConflictsClicked(Me, New EventArgs())

    End Sub

    ''' <summary>
    ''' With no wrapper or an unlisted COM version it returns False, which the click handler reports
    ''' as a possible partial deletion.
    ''' </summary>
    Private Function DeleteDuplicateInjections() As Boolean
        If mDI Is Nothing Then Return False

        Select Case mDI.COMVersion
            Case ComWrapperVersion.Access2000_XP_Version
                Return DeleteDuplicateInjections_AccessDB()
            Case ComWrapperVersion.Access2007_AccDB_Version
                Return DeleteDuplicateInjections_DIWrapper()
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Works directly on the Access data file named by the wrapper, so it needs that file name as
    ''' well as the wrapper.
    ''' </summary>
    Private Function DeleteDuplicateInjections_AccessDB() As Boolean
        Dim success As Boolean = True

        If (mDI Is Nothing) OrElse (String.IsNullOrEmpty(mDI.SelectedDahs_DataDBName)) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0016", "Cannot delete duplicate calibration injections without a DI wrapper.")
            Return False
        End If

        Dim daQATestIDs As New List(Of Integer)
        Dim tmpVal As Object = Nothing
        ' The zero and span duplicate cells are checked separately, so one row can contribute both
        ' its zero and its upscale record IDs. Only levels that actually have an injection record
        ' are collected.
        For Each row As Xceed.Grid.DataRow In gcCalibrations.DataRows
            Dim tag As CalibrationRowTag = TryCast(row.Tag, CalibrationRowTag)
            If (tag Is Nothing) OrElse (tag.Calibration Is Nothing) Then Continue For

            tmpVal = row.Cells(MCONST_CALCOLUMN_ZERODUP).Value
            Dim rawCal As CalData.RawAccessDBDailyQAData = TryCast(tag.Calibration, CalData.RawAccessDBDailyQAData)
            If (tmpVal IsNot Nothing) AndAlso CBool(tmpVal) AndAlso (rawCal.HasZeroInjectionRecord) Then
                daQATestIDs.Add(rawCal.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Zero).Value)
            End If

            tmpVal = row.Cells(MCONST_CALCOLUMN_SPANDUP).Value
            If (tmpVal IsNot Nothing) AndAlso CBool(tmpVal) AndAlso (rawCal.HasUpscaleInjectionRecord) Then
                daQATestIDs.Add(rawCal.Injection_RecordID(IDailyQAData.InjectionLevelEnum.Upscale).Value)
            End If
        Next

        Dim prog As ProgressWindow = Nothing
        ' The progress window appears only for more than 25 deletions and is hidden on both the
        ' failure and the normal path.
        If daQATestIDs.Count > 25 Then
            prog = ProgressWindow.ShowNewProgressWindow(Me.ParentForm, daQATestIDs.Count, "Deleting injections...")
        End If

        Dim cn As IDbConnection = MSJetDB.OpenDB(mDI.SelectedDahs_DataDBName)

        If (cn Is Nothing) Then
            If prog IsNot Nothing Then ProgressWindow.HideProgressWindow(prog)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0017", "Connection to database failed.")
            Return False
        End If

        Dim commandString As String = "DELETE FROM Calibration WHERE (CalibrationID={0});"

        'Perform the database ops
        For Each id As Integer In daQATestIDs
            Dim cmd As String = String.Format(commandString, id)
            ' Using And keeps the remaining deletes running after a failure, while any single
            ' failure makes the result False.
            success = success And MSJetDB.ExecuteNonQuerySQL(cn, cmd)
            If prog IsNot Nothing Then prog.Value += 1
        Next

        If prog IsNot Nothing Then ProgressWindow.HideProgressWindow(prog)

        cn.Close()
        cn = Nothing

        Return success

    End Function

    ''' <summary>
    ''' Uses the same row scan as the Access path but collects calibration objects and deletes each
    ''' level through CalData with the wrapper instead of raw SQL.
    ''' </summary>
    Private Function DeleteDuplicateInjections_DIWrapper() As Boolean
        Dim success As Boolean = True

        If (mDI Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUICAL-0021", "Cannot delete duplicate calibration injections without a DI wrapper.")
            Return False
        End If

        Dim zeroInjsToDelete As New List(Of IDailyQAData)
        Dim spanInjsToDelete As New List(Of IDailyQAData)
        Dim tmpVal As Object = Nothing
        For Each row As Xceed.Grid.DataRow In gcCalibrations.DataRows
            Dim tag As CalibrationRowTag = TryCast(row.Tag, CalibrationRowTag)
            If (tag Is Nothing) OrElse (tag.Calibration Is Nothing) Then Continue For

            tmpVal = row.Cells(MCONST_CALCOLUMN_ZERODUP).Value
            Dim rawCal As CalData.RawDIWrapperDailyQAData = TryCast(tag.Calibration, CalData.RawDIWrapperDailyQAData)
            If (tmpVal IsNot Nothing) AndAlso CBool(tmpVal) AndAlso (rawCal.HasZeroInjectionRecord) Then
                zeroInjsToDelete.Add(rawCal)
            End If

            tmpVal = row.Cells(MCONST_CALCOLUMN_SPANDUP).Value
            If (tmpVal IsNot Nothing) AndAlso CBool(tmpVal) AndAlso (rawCal.HasUpscaleInjectionRecord) Then
                spanInjsToDelete.Add(rawCal)
            End If

        Next

        Dim prog As ProgressWindow = Nothing
        ' The progress total counts both lists, one step per deletion call.
        If zeroInjsToDelete.Count + spanInjsToDelete.Count > 25 Then
            prog = ProgressWindow.ShowNewProgressWindow(Me.ParentForm, (zeroInjsToDelete.Count + spanInjsToDelete.Count), "Deleting records...")
        End If

        'Perform the database ops
        For Each qa As CalData.RawDIWrapperDailyQAData In zeroInjsToDelete
            ' As in the Access path, failures are accumulated without stopping the loop.
            success = success And CalData.DeleteDailyQATestInjection(qa, IDailyQAData.InjectionLevelEnum.Zero, mDI)
            If prog IsNot Nothing Then prog.Value += 1
        Next

        For Each qa As CalData.RawDIWrapperDailyQAData In spanInjsToDelete
            success = success And CalData.DeleteDailyQATestInjection(qa, IDailyQAData.InjectionLevelEnum.Upscale, mDI)
            If prog IsNot Nothing Then prog.Value += 1
        Next

        If prog IsNot Nothing Then ProgressWindow.HideProgressWindow(prog)

        Return success

    End Function

#End Region

#End Region

End Class
