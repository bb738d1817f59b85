' Fills the conflicts grid from the calibration conflict list, then marks the rows of the
' calibration grid with conflict icons, per-cell tooltip tags, pass markers, duplicate flags and a
' span scale letter. ShowData_Conflicts must run before ShowData_MarkDataRows. It uses
' calToGCIndexDict to attach each conflict to its calibration row's tag, and ShowData_MarkDataRows
' later reads those attached conflicts. ShowData_Conflicts also rebuilds conflictToGCIndexDict,
' which maps each conflict to its row index in the conflicts grid. Progress runs from 3 to 50 in
' the first routine and from 50 upward in the second. SetRowCellTags maps affected entries to
' calibration columns, and FindSpanScaleCode chooses high or low scale from the monitoring-plan
' spans that are active at the calibration's record time.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.ComponentModel
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General
Imports Lantarel.Breeze.UI.Editors.CalibrationData.EditorData.ColumnData
Imports System.Drawing

Partial Class EditorData
    Inherits UserControl

#Region "Private Member Functions"
    ''' <summary>
    ''' Rebuilds the conflicts grid from scratch on every call: button captions, three columns and
    ''' then one data row per conflict. It expects calToGCIndexDict to already map each calibration
    ''' to its row index in gcCalibrations, because it appends each conflict to that row's
    ''' CalibrationRowTag. It ends with progress at 50.
    ''' </summary>
    Private Sub ShowData_Conflicts(ByVal progress As IProgress)
        ' Conflicts list

        'caption on show conflict buttons
        If mConflicts IsNot Nothing Then
            ' Captions carry the list's own counts, so a list with 2 serious conflicts shows "2
            ' Serious".
            ButtonShowSeriousConflicts.Text = String.Format("{0} Serious", mConflicts.CountOfSerious)
            ButtonShowWarningConflicts.Text = String.Format("{0} Warnings", mConflicts.CountOfWarnings)
            ButtonShowInfoConflicts.Text = String.Format("{0} Info", mConflicts.CountOfInfo)
        Else
            ' With no list, the captions show only the bare severity names.
            ButtonShowSeriousConflicts.Text = "Serious"
            ButtonShowWarningConflicts.Text = "Warnings"
            ButtonShowInfoConflicts.Text = "Info"
        End If

        ' Clear removes the previous columns and rows as well, which is why every column below is
        ' added again on each call.
        gcConflicts.Clear()

        gcConflicts.AllowCellNavigation = True
        gcConflicts.SelectionMode = SelectionMode.MultiExtended
        gcConflicts.Trimming = StringTrimming.EllipsisCharacter
        gcConflicts.ScrollBars = Xceed.Grid.GridScrollBars.None

        ' The reverse lookup is emptied together with the grid, so the stored indexes always refer
        ' to the rows added in this pass.
        conflictToGCIndexDict.Clear()

        Dim xcm As New Xceed.Grid.ColumnManagerRow
        gcConflicts.FixedHeaderRows.Add(xcm)
        xcm.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        xcm.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

        Dim xc As Xceed.Grid.Column

        ' A 16-pixel column leaves room for the 14x14 severity images, which are drawn as cell
        ' backgrounds rather than as values.
        xc = New Xceed.Grid.Column(MCONST_CONFLICTCOLUMN_ICON)
        xc.Title = ""
        xc.ReadOnly = True
        xc.Width = 16
        gcConflicts.Columns.Add(xc)

        ' The column is typed as DateTime so that MCONST_TIMEFORMAT is applied when the timestamp
        ' is displayed.
        xc = New Xceed.Grid.Column("TimeStamp", GetType(System.DateTime))
        xc.FormatSpecifier = MCONST_TIMEFORMAT
        xc.ReadOnly = True
        xc.WordWrap = True
        xc.Width = 130
        gcConflicts.Columns.Add(xc)

        'note that this column header text must not be changed as some of the code checks the column by its ID, but are different in review panel and settings panel
        xc = New Xceed.Grid.Column(MCONST_CONFLICTCOLUMN_DESC)
        xc.ReadOnly = True
        xc.WordWrap = True
        ' This wide starting width is replaced by the fitted width once all rows have been added.
        xc.Width = 800
        gcConflicts.Columns.Add(xc)

        ' An empty or missing list produces a single text row in the header area. The method then
        ' returns before any progress update, so progress stays wherever the caller left it.
        If mConflicts Is Nothing OrElse mConflicts.Count = 0 Then
            Dim row2 As Xceed.Grid.TextRow
            row2 = New Xceed.Grid.TextRow("No conflicts found")
            gcConflicts.HeaderRows.Add(row2)
            Return
        End If

        ' Progress starts at 3 percent of 100 before any rows are added.
        Dim progressCount As Integer = 3
        progress.UpdateProgress(progressCount, 100)

        'we want to update the progress bar at 10%, 20%...90%
        Dim progressMarker As Integer = mConflicts.Count \ 9
        Dim uptoMarker As Integer = 0

        For Each xConflict As OneCalConflict In mConflicts
            ' Nothing entries get no row and are not counted toward the progress marker.
            If xConflict IsNot Nothing Then
                Dim xdr As Xceed.Grid.DataRow = gcConflicts.DataRows.AddNew()
                uptoMarker += 1

                ' The tag keeps the conflict object, so code holding a grid row can get back to
                ' its conflict.
                Dim newRow As New ConflictRowTag
                newRow.Conflict = xConflict
                xdr.Tag = newRow

                Dim cell As Xceed.Grid.Cell = xdr.Cells(MCONST_CONFLICTCOLUMN_ICON)
                cell.BackgroundImageAlignment = ContentAlignment.MiddleCenter
                cell.BackgroundImageStyle = Xceed.Grid.ImageStyle.Actual
                ' Info conflicts get no icon; only serious and warning conflicts get an image.
                If xConflict.Severity = CalConflictSeverity.Serious Then
                    cell.BackgroundImage = My.Resources.Error_14x14
                ElseIf xConflict.Severity = CalConflictSeverity.Warning Then
                    cell.BackgroundImage = My.Resources.Warning_14x14
                End If

                ' A conflict without a test summary leaves the TimeStamp cell empty and is not
                ' linked to any calibration row below.
                If xConflict.TestSummary IsNot Nothing Then
                    xdr.Cells("TimeStamp").Value = xConflict.TestSummary.RecordTime
                End If
                xdr.Cells(MCONST_CONFLICTCOLUMN_DESC).Value = xConflict.Desc

                'add to dictionary for reverse lookup
                If Not conflictToGCIndexDict.ContainsKey(xConflict) Then
                    conflictToGCIndexDict.Add(xConflict, xdr.Index)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0004", "Duplicate conflict found calibration conflict list.")
                End If

                ' rare conflicts are not able to associate with calibration rows
                If xConflict.TestSummary IsNot Nothing Then
                    ' Add conflict to row conflicts list
                    If calToGCIndexDict.ContainsKey(xConflict.TestSummary) Then
                        Dim xrow As CalibrationRowTag

                        ' The calibration row is reached through the index recorded in
                        ' calToGCIndexDict. The conflict list is created only on demand, so rows
                        ' without conflicts keep Nothing, and ShowData_MarkDataRows uses that to
                        ' skip them.
                        xrow = TryCast(gcCalibrations.DataRows(calToGCIndexDict(xConflict.TestSummary)).Tag, CalibrationRowTag)
                        If xrow IsNot Nothing Then
                            If xrow.Conflicts Is Nothing Then
                                xrow.Conflicts = New CalConflictList
                            End If
                            xrow.Conflicts.Add(xConflict)
                        End If
                    End If
                End If

                ' EndEdit commits the row that AddNew opened.
                xdr.EndEdit()
            End If

            'completed searching one row
            If uptoMarker = progressMarker Then
                progressCount += 3
                progress.UpdateProgress(progressCount, 100)
                uptoMarker = 0
            End If
        Next
        'added all rows

        progress.UpdateProgress(30, 100)
        xc = gcConflicts.Columns(MCONST_CONFLICTCOLUMN_DESC)
        ' The description column is resized to fit its longest text now that all rows exist.
        xc.Width = xc.GetFittedWidth()

        progress.UpdateProgress(50, 100)
    End Sub

    ''' <summary>
    ''' Marks calibration rows in two passes. The first pass walks every row: it tags cells for
    ''' attached conflicts, sets the row icon and pass marker, collects duplicate conflicts and
    ''' fills the scale letter. The second pass walks the collected zero and span duplicate
    ''' conflicts and clears the duplicate flag on one test of a run when every test in it is
    ''' flagged. It must run after ShowData_Conflicts, which attaches the conflicts.
    ''' </summary>
    Private Sub ShowData_MarkDataRows(ByVal progress As IProgress)
        ' mark rows with conflicts
        ' mark rows with zero/span deviations
        If gcCalibrations.DataRows.Count = 0 Then
            Return
        End If

        ' Conflicts that affect zero or span duplicates are gathered here for the second pass.
        Dim miscConflicts As New CalConflictList
        ' The cache is keyed on "USPID:CID", so the monitoring plan is searched once for each unit
        ' and component pair.
        Dim spanDictionary As New Dictionary(Of String, List(Of MonitoringSpanData))  'usp + cid

        Dim progressCount As Integer = 50
        ' Ceiling division: 20 rows give a marker of 3, so progress rises by 5 after every 3 rows.
        ' That makes 6 steps, from 50 to 80.
        Dim progressMarker As Integer = CInt(Math.Ceiling(gcCalibrations.DataRows.Count / 9))
        Dim uptoMarker As Integer = 0

        For Each xDataRow As Xceed.Grid.DataRow In gcCalibrations.DataRows
            uptoMarker += 1

            Dim xrow As CalibrationRowTag
            xrow = TryCast(xDataRow.Tag, CalibrationRowTag)
            If xrow IsNot Nothing AndAlso xrow.Conflicts IsNot Nothing Then
                Dim conflicts As CalConflictList
                conflicts = xrow.Conflicts

                ' sets CellTag for all conflict affected cells
                ' CellTag might contain conflict description, severity
                SetRowCellTags(xDataRow, conflicts)


                Dim hasSerious As Boolean = xrow.HasSeriousConflicts
                Dim hasWarning As Boolean = xrow.HasWarningConflicts

                Dim cell As Xceed.Grid.Cell = xDataRow.Cells(MCONST_CALCOLUMN_ICON)
                cell.BackgroundImageAlignment = ContentAlignment.MiddleCenter
                cell.BackgroundImageStyle = Xceed.Grid.ImageStyle.Actual
                ' Serious only shows the error icon and warning only shows the warning icon. Both
                ' together show the combined icon. Info-only conflicts leave the icon cell
                ' unchanged.
                If hasSerious AndAlso Not hasWarning Then
                    cell.BackgroundImage = My.Resources.Error_26x14
                ElseIf hasWarning AndAlso Not hasSerious Then
                    cell.BackgroundImage = My.Resources.Warning_26x14
                ElseIf hasWarning Then
                    If hasSerious Then
                        cell.BackgroundImage = My.Resources.ErrorAndWarning_26x14
                    End If
                End If


                ' CalGoodness2.0:  add special marker "warning icon" for all zero/span dup tests
                ' the cell content is not important
                ' Currently, the side effect is that the affected cell with have background = light red

                Dim foundPassConflict As Boolean = False
                ' One loop both collects duplicate conflicts and detects any pass-related conflict
                ' on the row.
                For Each onecr As OneCalConflict In conflicts
                    If onecr.AffectedEntries.Contains(CalAffectedEntry.ZeroDuplicate) OrElse onecr.AffectedEntries.Contains(CalAffectedEntry.SpanDuplicate) Then
                        ' special conflict for the cals only
                        miscConflicts.Add(onecr)
                    End If
                    If onecr.AffectedEntries.Contains(CalAffectedEntry.BadPass_3_1_2) OrElse onecr.AffectedEntries.Contains(CalAffectedEntry.Pass_3_1_2) Then
                        foundPassConflict = True
                    End If
                Next

                ' The pass cell gets a one-space value and a warning background image, which marks
                ' the cell.
                If foundPassConflict Then
                    cell = xDataRow.Cells(MCONST_CALCOLUMN_PASS)
                    cell.Value = " "
                    cell.BackgroundImageAlignment = ContentAlignment.MiddleCenter
                    cell.BackgroundImageStyle = Xceed.Grid.ImageStyle.Actual
                    cell.BackgroundImage = My.Resources.Warning_14x14
                End If
            End If

            'set scale field
            If xrow IsNot Nothing AndAlso xrow.Calibration IsNot Nothing Then
                Dim cal As IDailyQAData
                cal = xrow.Calibration

                Dim matchingSpans As List(Of MonitoringSpanData) = Nothing
                If Not spanDictionary.ContainsKey(cal.USPID & ":" & cal.CID) Then
                    ' On a cache miss, spans are looked up through the unit found by USPID and
                    ' then by component ID.
                    Dim xUSP As IUnitStackPipe = mMP.FindUnitStackPipe_(cal.USPID)
                    If xUSP IsNot Nothing Then
                        matchingSpans = xUSP.FindSpans_(cal.CID)
                    End If
                    If matchingSpans IsNot Nothing Then
                        spanDictionary.Add(cal.USPID & ":" & cal.CID, matchingSpans)
                    Else
                        ' When the unit or its spans are missing, an empty list is cached. The
                        ' error is then raised once per pair, and FindSpanScaleCode later finds no
                        ' span and returns Unknown.
                        MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0005", String.Format("Unable to find span data for USP {0} component {1}.", cal.USPID, cal.CID))
                        matchingSpans = New List(Of MonitoringSpanData)
                        spanDictionary.Add(cal.USPID & ":" & cal.CID, matchingSpans)
                    End If
                Else
                    matchingSpans = spanDictionary(cal.USPID & ":" & cal.CID)
                End If

                ' Only High and Low write a letter; Unknown leaves the scale cell as it was.
                Select Case FindSpanScaleCode(cal, matchingSpans)
                    Case SpanScaleCodeType.High
                        xDataRow.Cells(MCONST_CALCOLUMN_SCALE).Value = "H"
                    Case SpanScaleCodeType.Low
                        xDataRow.Cells(MCONST_CALCOLUMN_SCALE).Value = "L"
                End Select
            End If

            'completed searching one row
            If uptoMarker = progressMarker Then
                progressCount += 5
                progress.UpdateProgress(progressCount, 100)
                uptoMarker = 0
            End If
        Next
        'completed searching all rows

        ' CalGoodness2.0:  inform user if a sequence of
        ' consecutive duplicate cals then only the last one passes
        Dim duplicateTests As List(Of IDailyQAData)
        ' The second pass treats a duplicate cell value of False as a test that passes. If neither
        ' the listed duplicate tests nor the conflict's own test passes, the last entry of
        ' DuplicateTests has its flag cleared, so one test of the run shows as passing.
        Dim hasMatch As Boolean
        Dim indr As Xceed.Grid.DataRow
        For Each onecr As OneCalConflict In miscConflicts
            duplicateTests = Nothing
            hasMatch = False
            indr = Nothing
            If onecr.AffectedEntries.Contains(CalAffectedEntry.ZeroDuplicate) Then
                duplicateTests = onecr.DuplicateTests
                hasMatch = False

                If duplicateTests IsNot Nothing Then
                    indr = Nothing
                    For Each dupTest As IDailyQAData In duplicateTests
                        If dupTest IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(dupTest) Then
                            indr = gcCalibrations.DataRows(calToGCIndexDict(dupTest))
                        End If
                        If indr IsNot Nothing Then
                            ' CBool converts the flag; hasMatch becomes True as soon as one listed
                            ' test is not marked as a zero duplicate.
                            hasMatch = Not CBool(indr.Cells(MCONST_CALCOLUMN_ZERODUP).Value)
                        End If
                        ' we just need to know if there is one that passes
                        If hasMatch Then Exit For
                    Next

                    indr = Nothing
                    ' The conflict's own test row also counts as a possible passing test.
                    If onecr.TestSummary IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(onecr.TestSummary) Then
                        indr = gcCalibrations.DataRows(calToGCIndexDict(onecr.TestSummary))
                    End If

                    If indr IsNot Nothing Then
                        hasMatch = hasMatch OrElse Not CBool(indr.Cells(MCONST_CALCOLUMN_ZERODUP).Value)
                    End If

                    ' if all failed, let us set the last one to be pass
                    ' go backwards adn get the first cal in the candidate list
                    ' that is not yet set to .su zero self-duplicate
                    If Not hasMatch Then
                        Dim successCal As IDailyQAData = Nothing

                        If duplicateTests.Count > 0 Then
                            ' The last entry in DuplicateTests is the one chosen to pass.
                            successCal = duplicateTests(duplicateTests.Count - 1)
                        End If

                        If successCal IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(successCal) Then
                            indr = gcCalibrations.DataRows(calToGCIndexDict(successCal))
                        End If

                        ' Setting the flag to False removes the duplicate marker from that row's
                        ' zero duplicate cell.
                        If indr IsNot Nothing Then
                            ' i.e. indr.Cells(REVIEW_CALS_ZERODUP).Value ==> false ==> backgound does not have blue marker
                            indr.Cells(MCONST_CALCOLUMN_ZERODUP).Value = False
                        End If

                    End If
                End If
            End If

            ' Span duplicates follow the same steps on the span duplicate column. A conflict
            ' listing both entries is handled under both.
            If onecr.AffectedEntries.Contains(CalAffectedEntry.SpanDuplicate) Then
                duplicateTests = onecr.DuplicateTests
                hasMatch = False

                If duplicateTests IsNot Nothing Then
                    indr = Nothing

                    For Each dupTest As IDailyQAData In duplicateTests
                        If dupTest IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(dupTest) Then
                            indr = gcCalibrations.DataRows(calToGCIndexDict(dupTest))
                        End If
                        If indr IsNot Nothing Then
                            hasMatch = Not CBool(indr.Cells(MCONST_CALCOLUMN_SPANDUP).Value)
                        End If
                        ' we just need to know if there is one that passes
                        If hasMatch Then Exit For
                    Next

                    indr = Nothing
                    If onecr.TestSummary IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(onecr.TestSummary) Then
                        indr = gcCalibrations.DataRows(calToGCIndexDict(onecr.TestSummary))
                    End If

                    If indr IsNot Nothing Then
                        ' The conflict's own test row can supply the passing span test when no
                        ' listed duplicate does.
                        hasMatch = hasMatch OrElse Not CBool(indr.Cells(MCONST_CALCOLUMN_SPANDUP).Value)
                    End If

                    ' if all failed, let us set the last one to be pass
                    ' go backwards adn get the first cal in the candidate list
                    ' that is not yet set to .su span self-duplicate
                    If Not hasMatch Then
                        Dim successCal As IDailyQAData = Nothing

                        If duplicateTests.Count > 0 Then
                            successCal = duplicateTests(duplicateTests.Count - 1)
                        End If

                        If successCal IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(successCal) Then
                            indr = gcCalibrations.DataRows(calToGCIndexDict(successCal))
                        End If

                        ' Clearing the span flag on the chosen test makes it the passing span test
                        ' of the run.
                        If indr IsNot Nothing Then
                            ' i.e. indr.Cells(REVIEW_CALS_ZERODUP).Value ==> false ==> backgound does not have blue marker
                            indr.Cells(MCONST_CALCOLUMN_SPANDUP).Value = False
                        End If

                    End If
                End If
            End If


        Next
    End Sub

    ''' <summary>
    ''' For each conflict and each of its affected entries, selects the matching calibration cell
    ''' and creates or reuses its CellTag. The conflict description is then added to the tooltip for
    ''' its severity. Entries with no case below select no cell and are skipped.
    ''' </summary>
    Private Sub SetRowCellTags(ByVal xdr As Xceed.Grid.DataRow, ByVal conflicts As CalConflictList)
        'set tooltips for each affected cell
        For Each cm As OneCalConflict In conflicts
            'set tooltip for a user entered invalid value if all monitoring spans for that comp out range, e.g. CO span 400
            If cm.AffectedEntries IsNot Nothing Then
                For Each entry As CalAffectedEntry In cm.AffectedEntries
                    Dim cell As Xceed.Grid.Cell = Nothing

                    Select Case entry
                        Case CalAffectedEntry.Analyte
                            cell = xdr.Cells(MCONST_CALCOLUMN_PARAM)
                        Case CalAffectedEntry.USP_ID, CalAffectedEntry.BAD_USP_ID
                            cell = xdr.Cells(MCONST_CALCOLUMN_CID)
                        Case CalAffectedEntry.SpanValue, CalAffectedEntry.DefaultHighRange
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPAN)
                        Case CalAffectedEntry.Pass_3_1_2, CalAffectedEntry.BadPass_3_1_2
                            cell = xdr.Cells(MCONST_CALCOLUMN_PASS)
                        Case CalAffectedEntry.OnlineOffline, CalAffectedEntry.BadOnlineOffline
                            cell = xdr.Cells(MCONST_CALCOLUMN_ONLINE)
                        Case CalAffectedEntry.ZeroMeasurement
                            cell = xdr.Cells(MCONST_CALCOLUMN_ZEROMEAS)
                        Case CalAffectedEntry.ZeroReference
                            cell = xdr.Cells(MCONST_CALCOLUMN_ZEROREF)
                        Case CalAffectedEntry.ZeroDuplicate
                            cell = xdr.Cells(MCONST_CALCOLUMN_ZERODUP)
                            ' The zero duplicate flag is set to True here, and the second pass of
                            ' ShowData_MarkDataRows may later clear it.
                            cell.Value = True
                        Case CalAffectedEntry.ZeroTime
                            cell = xdr.Cells(MCONST_CALCOLUMN_ZEROTIME)
                        Case CalAffectedEntry.SpanMeasurement
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANMEAS)
                        Case CalAffectedEntry.SpanReference
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANREF)
                        Case CalAffectedEntry.SpanDuplicate
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANDUP)
                            ' The span duplicate flag works the same way as the zero duplicate
                            ' flag, in its own column.
                            cell.Value = True
                        Case CalAffectedEntry.SpanTime
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANTIME)
                        Case CalAffectedEntry.SpanCylinderID
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANCYL_ID)
                        Case CalAffectedEntry.SpanCylinderVendor
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANCYL_VENDOR)
                        Case CalAffectedEntry.SpanCylinderGasType
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANCYL_GASTYPE)
                        Case CalAffectedEntry.GasExpiration
                            cell = xdr.Cells(MCONST_CALCOLUMN_SPANCYL_EXP)
                    End Select

                    Dim newCellTag As CellTag = Nothing
                    If cell IsNot Nothing Then
                        ' A CellTag is created on first use. If the cell already holds a tag of
                        ' another type, TryCast gives Nothing and the entry is skipped.
                        If cell.Tag Is Nothing Then
                            newCellTag = New CellTag
                            cell.Tag = newCellTag
                        Else
                            newCellTag = TryCast(cell.Tag, CellTag)
                        End If
                    End If

                    If newCellTag IsNot Nothing Then
                        Select Case cm.Severity
                            Case Lantarel.Breeze.ConflictCheck.CalConflictSeverity.Info
                                ' Several conflicts on one cell are joined by CRLF, so two
                                ' warnings "A" and "B" give "A", a line break, then "B".
                                If String.IsNullOrEmpty(newCellTag.InfoToolTip) Then
                                    newCellTag.InfoToolTip = cm.Desc
                                Else
                                    newCellTag.InfoToolTip += vbCrLf & cm.Desc
                                End If
                            Case Lantarel.Breeze.ConflictCheck.CalConflictSeverity.Warning
                                If String.IsNullOrEmpty(newCellTag.WarningToolTip) Then
                                    newCellTag.WarningToolTip = cm.Desc
                                Else
                                    newCellTag.WarningToolTip += vbCrLf & cm.Desc
                                End If
                            Case Lantarel.Breeze.ConflictCheck.CalConflictSeverity.Serious
                                If String.IsNullOrEmpty(newCellTag.SeriousToolTip) Then
                                    newCellTag.SeriousToolTip = cm.Desc
                                Else
                                    newCellTag.SeriousToolTip += vbCrLf & cm.Desc
                                End If
                        End Select
                    End If

                Next
            End If
        Next
    End Sub

    'Where in a series of spans does this calibration?
    Private Function FindSpanScaleCode(ByVal cal As IDailyQAData, ByVal spans As List(Of MonitoringSpanData)) As SpanScaleCodeType
        ' Returns High or Low by matching the calibration's instrument span against the spans
        ' whose begin and end hours enclose its record time. It raises an error message and
        ' returns Unknown whenever the match is missing or ambiguous.
        Dim atDate As Date = cal.RecordTime
        Dim spanA As MonitoringSpanData = Nothing
        Dim spanB As MonitoringSpanData = Nothing

        If cal Is Nothing OrElse spans Is Nothing Then
            Return SpanScaleCodeType.Unknown
        End If

        ' A span matches when the record time lies within its begin and end hours, both ends
        ' included. The first match goes to spanA and every later match overwrites spanB, so with
        ' three matches spanB is the third.
        For Each xSpan As MonitoringSpanData In spans
            If DateTime.Compare(xSpan.BeginDateHour_, atDate) <= 0 AndAlso DateTime.Compare(xSpan.EndDateHour_, atDate) >= 0 Then
                If spanA Is Nothing Then
                    spanA = xSpan
                Else
                    spanB = xSpan
                End If
            End If
        Next

        'If no dates match, quit
        If spanA Is Nothing AndAlso spanB Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0006", String.Format("Unable to find monitoring span data for component ID {0}.", cal.CID))
            Return SpanScaleCodeType.Unknown
        End If


        ' With one matching span, the result is Unknown in three cases: the span carries a default
        ' high range, the span is Low, or a non-interference test has a flow span that differs
        ' from the instrument span by 0.00001 or more. Otherwise the result is the span's own
        ' scale code.
        If spanB Is Nothing Then 'Only one span started at this time.
            If spanA.DefaultHighRange_.HasValue _
                Then
                MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0007", String.Format("Unable to find monitoring span data for component ID {0}.", cal.CID))
                Return SpanScaleCodeType.Unknown
            End If


            'Instrument spans don't match. Assume we can't figure the gas flows.
            If cal.IsInterferenceTest = False AndAlso spanA.FlowSpanValue_.HasValue Then
                If cal.InstrumentSpan.HasValue Then
                    If Math.Abs(spanA.FlowSpanValue_.GetValueOrDefault - cal.InstrumentSpan.GetValueOrDefault) >= 0.00001 Then
                        MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0008", String.Format("Calibration instrument span for component ID {0} does not match monitoring plan.", cal.CID))
                        Return SpanScaleCodeType.Unknown
                    End If
                End If
            End If

            If spanA.SpanScaleCode = SpanScaleCodeType.Low _
                Then
                MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0009", String.Format("Low scale instrument span found without corresponding high scale span data for component ID {0}.", cal.CID))
                Return SpanScaleCodeType.Unknown
            End If


            Return spanA.SpanScaleCode
        End If


        'Two or more spans started at this hour
        If spanA.DefaultHighRange_.HasValue() AndAlso spanB.DefaultHighRange_.HasValue() Then
            MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0010", String.Format("Two default high ranges found for component ID {0}.", cal.CID))
            Return SpanScaleCodeType.Unknown
        End If


        'Error out if we have dupe spanranges
        If spanA.SpanScaleCode = spanB.SpanScaleCode Then
            MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUICAL-0011", String.Format("Duplicate span ranges found for component ID {0}.", cal.CID))
            Return SpanScaleCodeType.Unknown
        End If


        'Decide which is the HIGH RANGE, and which is LOW and the calibration value
        Dim xHighSpan As MonitoringSpanData = Nothing
        Dim xLowSpan As MonitoringSpanData = Nothing
        Dim xInstrumentValueSpan As MonitoringSpanData = Nothing

        ' A default high range flag decides which span is high, and that span is also used for the
        ' instrument value.
        If spanA.DefaultHighRange_.HasValue() Then
            xHighSpan = spanA
            xInstrumentValueSpan = spanA
            xLowSpan = spanB
        ElseIf spanB.DefaultHighRange_.HasValue() Then
            xHighSpan = spanB
            xInstrumentValueSpan = spanB
            xLowSpan = spanA
        Else
            'Ideally it has a default range flag and we select it simply.  Failing that, just use the span scale codes.
            If spanA.SpanScaleCode = SpanScaleCodeType.High Then
                xInstrumentValueSpan = spanA
                xLowSpan = spanB
            ElseIf spanB.SpanScaleCode = SpanScaleCodeType.High Then
                xInstrumentValueSpan = spanB
                xLowSpan = spanA
            Else
                Return SpanScaleCodeType.Unknown
            End If
        End If

        ' Missing values count as 0 here. Example: low span 50, high span 200 and instrument span
        ' 50 give Low. On the default-range path xInstrumentValueSpan is xHighSpan, so an
        ' instrument span of 200 skips the second test and ends as Unknown. On the scale-code
        ' path, 200 matches and returns High.
        If Math.Abs(xLowSpan.SpanValue_.GetValueOrDefault - cal.InstrumentSpan.GetValueOrDefault) < 0.00001 Then
            Return xLowSpan.SpanScaleCode
        ElseIf xInstrumentValueSpan IsNot xHighSpan Then
            If Math.Abs(xInstrumentValueSpan.SpanValue_.GetValueOrDefault - cal.InstrumentSpan.GetValueOrDefault) < 0.00001 Then
                Return xInstrumentValueSpan.SpanScaleCode
            End If
        End If

        ' An instrument span matching neither span within 0.00001 gives Unknown.
        Return SpanScaleCodeType.Unknown
    End Function
#End Region

End Class
