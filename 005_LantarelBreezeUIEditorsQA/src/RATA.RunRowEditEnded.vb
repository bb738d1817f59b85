' Handles the end of an edit on one row of the RATA run grid, whose Tag holds the RATARunData the
' row shows. Each cell is read, normalised (CEM and reference values rounded by system type, load
' rounded to a whole number), stored on that run object and, where rounded, written back to the
' cell, while a flag records whether anything differs from what was stored. The run status cell
' also adds or removes the flow detail row. When anything changed, the owning RATA summary and
' test are found in the loaded test data, dates are copied to runs that lack them, the
' DataPrep_RATA recalculations run in order, and DataEdited is raised.
#Region "Imports"

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General

#End Region

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl

    Implements IQATestDataView

    ' Member variables

    'Edit Control


    ' Events defined

    ' Declarations and Methods for RATA Run Grid Coulmns

    Private Sub RataRowEditEnded(ByVal sender As Object, ByVal e As EventArgs)


        ' Nothing happens unless the run data panel is showing and test data is loaded, so edits
        ' made while the panel is hidden are ignored.
        If pnlRunData.Visible = True AndAlso Not (mtsdTestData Is Nothing) Then
            Dim drtRow As Xceed.Grid.DataRow
            Dim rdtRunData As RATARunData
            Dim dtmDate As DateTime
            Dim decValue As Decimal
            Dim intValue As Integer
            ' One format string serves both the CEM and the reference blocks; it stays "{0}" when
            ' no system is set or the system type matches no case below, so those values are
            ' stored unrounded.
            Dim strFormat As String = "{0}"
            ' blnEdited gathers changes across all cells; the two date flags are kept apart
            ' because only a newly set begin or end date is copied to other runs further down.
            Dim blnEdited As Boolean = False
            Dim blnBeginDateEdited As Boolean = False
            Dim blnEndDateEdited As Boolean = False

            ' A sender that is not a grid DataRow, or a row whose Tag is not RATARunData, leaves
            ' rdtRunData as Nothing and the whole edit is skipped.
            drtRow = TryCast(sender, Xceed.Grid.DataRow)
            rdtRunData = Nothing
            If Not (drtRow Is Nothing) Then
                rdtRunData = TryCast(drtRow.Tag, RATARunData)
            End If

            ' if rdtRunData is nothing then nothing to edit
            If Not (rdtRunData Is Nothing) Then
                ' validate and update the fields
                Try
                    ' Begin Date
                    If drtRow.Cells(MCONST_RATARUNCOL_BEGINDATE).Value Is Nothing Then
                        ' Plain assignment rather than OrElse is correct here because this is the
                        ' first field checked. Clearing the begin date counts as an edit only if a
                        ' date was stored, and it does not set blnBeginDateEdited.
                        blnEdited = (rdtRunData.BeginDate.HasValue)
                        rdtRunData.BeginDate = Nothing
                    Else
                        dtmDate = CDate(drtRow.Cells(MCONST_RATARUNCOL_BEGINDATE).Value)
                        ' The edit counts when no date was stored or the stored date differs;
                        ' HasValue is tested first so the nullable comparison is never reached
                        ' with an empty value.
                        blnEdited = (Not (rdtRunData.BeginDate.HasValue AndAlso dtmDate = rdtRunData.BeginDate))
                        blnBeginDateEdited = blnEdited
                        rdtRunData.BeginDate = dtmDate
                    End If

                    ' Begin Time
                    If drtRow.Cells(MCONST_RATARUNCOL_BEGINTIME).Value Is Nothing Then
                        ' An empty time cell counts as an edit when either the stored hour or the
                        ' stored minute is non-empty; both are then cleared to empty strings.
                        blnEdited = blnEdited OrElse (Not String.IsNullOrEmpty(rdtRunData.BeginHour) OrElse Not String.IsNullOrEmpty(rdtRunData.BeginMinute))

                        rdtRunData.BeginHour = ""
                        rdtRunData.BeginMinute = ""
                    Else
                        ' Only the Hour and Minute parts of the time cell's DateTime are used; its
                        ' date part is ignored.
                        dtmDate = CDate(drtRow.Cells(MCONST_RATARUNCOL_BEGINTIME).Value)

                        ' A stored hour that does not parse becomes -1, which never equals a real
                        ' hour, so a stored "" against a cell of 09:15 counts as an edit.
                        If Not (Integer.TryParse(rdtRunData.BeginHour, intValue)) Then
                            intValue = -1
                        End If
                        blnEdited = blnEdited OrElse (intValue <> dtmDate.Hour)

                        If Not (Integer.TryParse(rdtRunData.BeginMinute, intValue)) Then
                            intValue = -1
                        End If
                        blnEdited = blnEdited OrElse (intValue <> dtmDate.Minute)

                        rdtRunData.BeginHour = dtmDate.Hour.ToString
                        rdtRunData.BeginMinute = dtmDate.Minute.ToString
                    End If

                    ' End Date
                    If drtRow.Cells(MCONST_RATARUNCOL_ENDDATE).Value Is Nothing Then
                        ' End date follows the begin date rules, except that blnEndDateEdited is
                        ' set from the comparison itself and then folded into blnEdited.
                        blnEdited = blnEdited OrElse (rdtRunData.EndDate.HasValue)

                        rdtRunData.EndDate = Nothing
                    Else
                        dtmDate = CDate(drtRow.Cells(MCONST_RATARUNCOL_ENDDATE).Value)
                        blnEndDateEdited = (Not (rdtRunData.EndDate.HasValue AndAlso dtmDate = rdtRunData.EndDate))
                        blnEdited = blnEdited OrElse blnEndDateEdited
                        rdtRunData.EndDate = dtmDate
                    End If

                    ' End Time
                    If drtRow.Cells(MCONST_RATARUNCOL_ENDTIME).Value Is Nothing Then
                        ' Same rule as the begin time: hour and minute are stored as strings, and
                        ' an empty cell clears both.
                        blnEdited = blnEdited OrElse (Not String.IsNullOrEmpty(rdtRunData.EndHour) OrElse Not String.IsNullOrEmpty(rdtRunData.EndMinute))

                        rdtRunData.EndHour = ""
                        rdtRunData.EndMinute = ""
                    Else
                        dtmDate = CDate(drtRow.Cells(MCONST_RATARUNCOL_ENDTIME).Value)

                        If Not Integer.TryParse(rdtRunData.EndHour, intValue) Then
                            intValue = -1
                        End If
                        blnEdited = blnEdited OrElse (intValue <> dtmDate.Hour)

                        If Not Integer.TryParse(rdtRunData.EndMinute, intValue) Then
                            intValue = -1
                        End If
                        blnEdited = blnEdited OrElse intValue <> dtmDate.Minute

                        rdtRunData.EndHour = dtmDate.Hour.ToString
                        rdtRunData.EndMinute = dtmDate.Minute.ToString
                    End If

                    ' The Cem Value
                    If drtRow.Cells(MCONST_RATARUNCOL_CEMVALUE).Value Is Nothing Then
                        ' An empty CEM cell clears the stored value and counts as an edit only if
                        ' a value was there.
                        blnEdited = blnEdited OrElse (rdtRunData.CemValue_.HasValue)
                        rdtRunData.CemValue_ = Nothing

                    Else


                        ' CDec throws on text that is not a number; the Catch below reports it,
                        ' but fields already assigned above keep their new values.
                        decValue = CDec(drtRow.Cells(MCONST_RATARUNCOL_CEMVALUE).Value)

                        ' Set decimal places according to system type
                        If Not mmsdSystem Is Nothing Then
                            ' Decimal places depend on the system type: three for SO2, O2 and CO2,
                            ' one for the listed gases, and flow is rounded to thousands.
                            Select Case mmsdSystem.SystemTypeCode

                                Case SystemTypeCodeType.SO2, SystemTypeCodeType.O2, _
                                    SystemTypeCodeType.CO2
                                    ' 3 decimal places for these pollutant(s)
                                    decValue = Math.Round(decValue, 3)
                                    strFormat = "{0:F3}"

                                Case SystemTypeCodeType.NOx, SystemTypeCodeType.HCl, SystemTypeCodeType.HF, SystemTypeCodeType.THG, _
                                    SystemTypeCodeType.NH3, SystemTypeCodeType.HG, SystemTypeCodeType.CH4
                                    ' 1 decimal place for these pollutant(s)
                                    decValue = Math.Round(decValue, 1)
                                    strFormat = "{0:F1}"

                                ' Math.Round on a Decimal rounds halves to even, so 123456.7
                                ' becomes 123.4567, then 123, then 123000, and 2500 becomes 2.5,
                                ' then 2, then 2000.
                                Case SystemTypeCodeType.FLOW
                                    ' 0 decimal places for a flow data
                                    decValue = Math.Round(decValue / 1000) * 1000
                                    strFormat = "{0:F0}"

                            End Select
                        Else
                            strFormat = "{0}"
                        End If

                        ' updates
                        blnEdited = blnEdited OrElse (Not (rdtRunData.CemValue_.HasValue AndAlso decValue = rdtRunData.CemValue_))

                        ' The comparison above uses the rounded number, so re-entering a value
                        ' that rounds to the stored one is not treated as an edit.
                        rdtRunData.CEMValue = String.Format(strFormat, decValue)
                        ' The formatted text is parsed back into the cell so the grid shows the
                        ' rounded value; with FLOW, 123456.7 typed in shows as 123000.
                        drtRow.Cells(MCONST_RATARUNCOL_CEMVALUE).Value = CDec(rdtRunData.CEMValue)

                    End If


                    ' The Reference Value
                    If drtRow.Cells(MCONST_RATARUNCOL_REFVALUE).Value Is Nothing Then
                        blnEdited = blnEdited OrElse (rdtRunData.RATAReferenceValue_.HasValue)
                        rdtRunData.RATAReferenceValue_ = Nothing

                    Else

                        ' Reference value follows exactly the same rounding and format rules as
                        ' the CEM value above.
                        decValue = CDec(drtRow.Cells(MCONST_RATARUNCOL_REFVALUE).Value)

                        ' Set decimal places according to system type
                        If Not mmsdSystem Is Nothing Then
                            Select Case mmsdSystem.SystemTypeCode

                                Case SystemTypeCodeType.SO2, SystemTypeCodeType.O2, _
                                    SystemTypeCodeType.CO2
                                    ' 3 decimal places for these pollutant(s)

                                    decValue = Math.Round(decValue, 3)
                                    strFormat = "{0:F3}"

                                Case SystemTypeCodeType.NOx, SystemTypeCodeType.HCl, SystemTypeCodeType.HF, SystemTypeCodeType.THG, _
                                    SystemTypeCodeType.NH3, SystemTypeCodeType.HG, SystemTypeCodeType.CH4
                                    ' 1 decimal place for these pollutant(s)

                                    decValue = Math.Round(decValue, 1)
                                    strFormat = "{0:F1}"

                                Case SystemTypeCodeType.FLOW
                                    ' 0 decimal places for a flow data

                                    decValue = Math.Round(decValue / 1000) * 1000
                                    strFormat = "{0:F0}"

                            End Select
                        Else
                            strFormat = "{0}"
                        End If

                        ' With an SO2 system, a stored 1.234 and a typed 1.2341 round to the same
                        ' value, so this field adds no edit.
                        blnEdited = blnEdited OrElse (Not (rdtRunData.RATAReferenceValue_.HasValue AndAlso decValue = rdtRunData.RATAReferenceValue_))

                        rdtRunData.RATAReferenceValue = String.Format(strFormat, decValue)
                        drtRow.Cells(MCONST_RATARUNCOL_REFVALUE).Value = CDec(rdtRunData.RATAReferenceValue)
                    End If


                    ' The difference cell is refreshed only when something changed and both values
                    ' are present; clearing either value leaves the old difference in the cell.
                    If blnEdited AndAlso
                       rdtRunData.RATAReferenceValue_.HasValue AndAlso
                       rdtRunData.CemValue_.HasValue Then

                        ' Difference is CEM minus reference, for example 10.5 minus 10.2 gives
                        ' 0.3; GetValueOrDefault is safe because both HasValue checks passed.
                        drtRow.Cells(MCONST_RATARUNCOL_VALUEDIFF).Value = rdtRunData.CemValue_.GetValueOrDefault() - rdtRunData.RATAReferenceValue_.GetValueOrDefault()
                    End If

                    ' Unit Load
                    If drtRow.Cells(MCONST_RATARUNCOL_LOAD).Value Is Nothing Then
                        blnEdited = blnEdited OrElse (rdtRunData.GrossUnitLoad_.HasValue)
                        rdtRunData.GrossUnitLoad_ = Nothing
                    Else
                        ' Load is always rounded to a whole number with halves to even, so 12.5
                        ' becomes 12 and 13.5 becomes 14.
                        decValue = CDec(drtRow.Cells(MCONST_RATARUNCOL_LOAD).Value)
                        ' always round to a whole number
                        decValue = Math.Round(decValue)

                        blnEdited = blnEdited OrElse (Not (rdtRunData.GrossUnitLoad_.HasValue AndAlso decValue = rdtRunData.GrossUnitLoad_))

                        rdtRunData.GrossUnitLoad_ = decValue

                        ' The cell is reloaded from GrossUnitLoad so the grid shows the rounded
                        ' load.
                        drtRow.Cells(MCONST_RATARUNCOL_LOAD).Value = CDec(rdtRunData.GrossUnitLoad)
                    End If

                    ' Status
                    Dim ucRunStatusCode As RunStatusCodeType

                    If drtRow.Cells(MCONST_RATARUNCOL_STATUS).Value Is Nothing Then
                        ' An empty status cell resets the run to None and counts as an edit only
                        ' if a status was set.
                        blnEdited = blnEdited OrElse rdtRunData.RunStatusCode <> RunStatusCodeType.None

                        rdtRunData.RunStatusCode = RunStatusCodeType.None
                    Else
                        ucRunStatusCode = RunStatusCodeType.None

                        ' The status cell is a Boolean: True marks the run Rejected, False marks
                        ' it Accepted.
                        If CBool(drtRow.Cells(MCONST_RATARUNCOL_STATUS).Value) Then
                            ucRunStatusCode = RunStatusCodeType.Rejected
                        Else
                            ucRunStatusCode = RunStatusCodeType.Accepted
                        End If

                        ' A run that still had status None always counts as edited once the cell
                        ' holds a value, even though the cell may not have changed.
                        blnEdited = blnEdited OrElse rdtRunData.RunStatusCode = RunStatusCodeType.None OrElse ucRunStatusCode <> rdtRunData.RunStatusCode
                        rdtRunData.RunStatusCode = ucRunStatusCode


                        ' Flow detail rows are handled only when this row has a detail grid, and
                        ' only its first detail grid is used.
                        If drtRow.DetailGrids.Count > 0 Then
                            ' Handle flow rata run data
                            Dim drtFlowRow As Xceed.Grid.DataRow = Nothing

                            ' A run that becomes Rejected and has no flow data gets a new
                            ' FlowRATARunData and one detail row bound to it through its Tag.
                            If ucRunStatusCode = RunStatusCodeType.Rejected AndAlso _
                                rdtRunData.FlowRATARunData Is Nothing Then

                                rdtRunData.FlowRATARunData = New FlowRATARunData

                                ' Tags are cleared before Clear so no removed detail row still
                                ' references run data.
                                For Each drtFlowRow In drtRow.DetailGrids(0).DataRows
                                    drtFlowRow.Tag = Nothing
                                Next

                                drtRow.DetailGrids(0).DataRows.Clear()

                                drtFlowRow = drtRow.DetailGrids(0).DataRows.AddNew
                                drtFlowRow.Tag = rdtRunData.FlowRATARunData

                                SetDataRowCells(drtFlowRow, rdtRunData.FlowRATARunData)
                                ' EndEdit commits the new detail row after its cells are filled
                                ' from the flow data.
                                drtFlowRow.EndEdit()

                            ElseIf ucRunStatusCode <> RunStatusCodeType.Rejected AndAlso _
                                    Not rdtRunData.FlowRATARunData Is Nothing Then

                                ' A run that is no longer Rejected loses its flow data and all
                                ' detail rows; a Rejected run that already has flow data is left
                                ' alone.
                                rdtRunData.FlowRATARunData = Nothing

                                For Each drtFlowRow In drtRow.DetailGrids(0).DataRows
                                    drtFlowRow.Tag = Nothing
                                Next

                                drtRow.DetailGrids(0).DataRows.Clear()

                            End If
                        End If
                    End If

                    ' Everything below runs only when at least one field actually changed, which
                    ' avoids recalculating after an edit that altered nothing.
                    If blnEdited Then
                        ' find the monitoring system & load test the edit is associated with

                        Dim rdtRataData As RATAData = Nothing
                        Dim rdtRataSummary As RATASummaryData = Nothing
                        Dim mldMonLoad As MonitoringLoadData = Nothing
                        ' Items is searched for the RATAData whose summary list contains this
                        ' exact run object; the first match wins and both loops stop there.
                        For Each objItem As Object In mtsdTestData.Items
                            ' rata test summary data
                            Dim ratTemp As RATAData = TryCast(objItem, RATAData)
                            If ratTemp IsNot Nothing Then
                                ' rata summary data
                                For Each rdtSummary As RATASummaryData In ratTemp.RATASummaryData
                                    ' skip summary if it is nothing or there are no run data objects
                                    If rdtSummary IsNot Nothing AndAlso rdtSummary.RATARunData IsNot Nothing Then
                                        ' check if contains rata run data object we just messed with
                                        If rdtSummary.RATARunData.Contains(rdtRunData) Then
                                            ' Summary and RATA data are set together, so a found
                                            ' RATA test always comes with its summary for the
                                            ' recalculation below.
                                            rdtRataSummary = rdtSummary
                                            rdtRataData = ratTemp
                                            ' found one, so find MonitoringLoadData
                                            Dim dtNewestRunEndTime As System.Nullable(Of System.DateTime) = Nothing
                                            ' Keeps the latest run end time. Until a value is
                                            ' found, each run's end time is taken even if empty;
                                            ' after that, only a later, non-empty one replaces it.
                                            ' Runs ending 10:00, none, 09:00 and 11:30 give 11:30.
                                            For Each rdtRun As RATARunData In rdtSummary.RATARunData
                                                ' skip if end time is before current time
                                                If dtNewestRunEndTime IsNot Nothing Then
                                                    ' Reads as "end time is Nothing": once a time is
                                                    ' held, runs without an end time are skipped.
                                                    If Not rdtRun.EndDateTime_ IsNot Nothing Then
                                                        Continue For
                                                    End If
                                                    If rdtRun.EndDateTime_ <= dtNewestRunEndTime Then
                                                        Continue For
                                                    End If
                                                End If
                                                dtNewestRunEndTime = rdtRun.EndDateTime_
                                            Next
                                            ' Looked up by the test's unit or stack ID, which
                                            ' comes from the loaded test data and not from the
                                            ' run.
                                            Dim mpsUnitStackPipe As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(mtsdTestData.USPID)
                                            ' When the unit or stack is not found or no run has an
                                            ' end time, mldMonLoad stays Nothing and is passed on as
                                            ' such.
                                            If mpsUnitStackPipe IsNot Nothing AndAlso dtNewestRunEndTime IsNot Nothing Then
                                                mldMonLoad = mpsUnitStackPipe.FindMonitorLoad_(dtNewestRunEndTime.Value)
                                            End If

                                            ' Leaves the summary loop once the owning summary is
                                            ' found; the check below then leaves the item loop.
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                            If rdtRataData IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        ' If no RATA test contains the run, no recalculation runs, but the control
                        ' is still marked edited and DataEdited is still raised.
                        If Not rdtRataData Is Nothing Then

                            ' A begin or end date newly set on this run is copied to every grid
                            ' row whose run lacks that date; rows that already have one keep it.
                            If blnBeginDateEdited OrElse blnEndDateEdited Then
                                ' need to update all rows that have either a begin date or end date not set
                                Dim drtGridRow As Xceed.Grid.DataRow
                                Dim blnUpdateRow As Boolean
                                Dim rrdRunData As RATARunData

                                For Each drtGridRow In xceedRunGrid.DataRows

                                    blnUpdateRow = False

                                    ' Rows whose Tag is not RATARunData are skipped.
                                    rrdRunData = TryCast(drtGridRow.Tag, RATARunData)

                                    If Not rrdRunData Is Nothing Then

                                        ' set the begin date
                                        If blnBeginDateEdited Then
                                            If Not rrdRunData.BeginDate.HasValue Then

                                                rrdRunData.BeginDate = rdtRunData.BeginDate
                                                blnUpdateRow = True
                                            End If
                                        End If

                                        ' set the end date
                                        If blnEndDateEdited Then
                                            If Not rrdRunData.EndDate.HasValue Then

                                                rrdRunData.EndDate = rdtRunData.EndDate
                                                blnUpdateRow = True
                                            End If
                                        End If

                                        ' Only rows whose run data changed have their cells
                                        ' refreshed from it; the edited row already has both
                                        ' dates, so it is never rewritten here.
                                        If blnUpdateRow Then
                                            SetDataRowCells(drtGridRow, rrdRunData)
                                        End If
                                    End If

                                Next
                            End If

                            ' run prep data algorithms

                            ' Need to check for reference test times on an hour boundary.
                            ' If they are NOT 1 hour in length they need to be reported with HL flag
                            ' Either way, must be aligned to clock hour
                            Dim blnRunsAssociatedWithAHour As Boolean = False
                            ' With no system set, or a non-FLOW system, blnRunsAssociatedWithAHour
                            ' stays False.
                            If Not mmsdSystem Is Nothing Then
                                ' The flow-to-load claim is checked only for FLOW systems, and for
                                ' other systems the flag stays False.
                                If mmsdSystem.SystemTypeCode = SystemTypeCodeType.FLOW Then
                                    If Not mtsdTestData.TestQualificationData Is Nothing Then
                                        For Each rdtQual As TestQualificationData In mtsdTestData.TestQualificationData
                                            ' True as soon as any qualification record on the test
                                            ' carries the NLE claim code; the loop keeps going but
                                            ' cannot turn it back to False.
                                            blnRunsAssociatedWithAHour = (blnRunsAssociatedWithAHour OrElse (rdtQual.TestClaimCode = TestClaimCodeType.NLE))
                                        Next
                                    End If
                                End If
                            End If

                            ' Runs are reordered first, then the summary that holds this run is
                            ' recalculated, then its RATA test, then the overall test summary.
                            DataPrep_RATA.OrderRATARunDataList(rdtRataSummary.RATARunData)
                            DataPrep_RATA.RecalculateRATASummaryData(mmsdSystem, rdtRataSummary)
                            ' The monitoring load may be Nothing here when no unit or stack was
                            ' found or no run had an end time.
                            DataPrep_RATA.RecalculateRATAData(mmsdSystem, mldMonLoad, rdtRataData, mmpMonPlan.ReportsOzoneSeasonOnly_, blnRunsAssociatedWithAHour)
                            DataPrep_RATA.RecalulateTestSummaryForRATA(mtsdTestData)
                        End If

                        ' Set check
                        mblnEdited = True

                        ' Raised only after the recalculations so listeners see updated summary
                        ' values.
                        RaiseEvent DataEdited(Me, New EventArgs)

                    End If

                Catch ex As Exception
                    ' Any failure, such as text that cannot convert to a date or number, shows a
                    ' message box and is also raised as error BUIQA-0186; the edit is not rolled
                    ' back.
                    MsgBox("Error in validating rata row:  " + ex.Message, MsgBoxStyle.Critical)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0186", ex.Message)
                End Try
            End If
        End If

    End Sub

End Class
End Namespace
