Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.UI.Editors.HourlyData.RowFilters

Namespace Lantarel.Breeze.UI.Editors.HourlyData

''' <summary>
''' The hourly data grid of a quarter: one row per hour, a value column (and a monitor code column
''' where the data has codes) per Breeze hourly record, and below it the conflicts found in the
''' data. Values and monitor codes of host PIDs are edited in the grid or, for several hours or the
''' PIDs behind a computed one, in the HourEditor; the edits are kept until SaveAllEdits writes
''' them through the DI wrapper.
''' </summary>
Partial Friend Class EditorData
    Inherits System.Windows.Forms.UserControl

#Region "Constants"

    ''' <summary>
    ''' The serious and warning colors go to the CustomTextViewer as well as to the time cells and
    ''' the conflict list, so a cell's mark and its hour's color agree.
    ''' </summary>
    Friend Shared ReadOnly cConflictBackColorSerious As Color = CommonColors.Color_Serious
    Friend Shared ReadOnly cConflictBackColorWarning As Color = CommonColors.Color_Warning
    ''' <summary>
    ''' The info color is not passed to the viewer; it only colors time cells and the severity cells
    ''' of the conflict list.
    ''' </summary>
    Private Shared ReadOnly cConflictBackColorInfo As Color = SystemColors.Info

    ''' <summary>
    ''' Both grids use this name for their hour column, so row.Cells(cTStampColumn) works in the
    ''' conflict grid.
    ''' </summary>
    Private Const cTStampColumn As String = "TStamp"
    ''' <summary>
    ''' The monitor code column's key is the item name plus this suffix, so it does not clash with
    ''' the value column keyed by the bare item name, e.g. "Flow" and "Flow MC".
    ''' </summary>
    Private Const cMCColumnSuffix As String = " MC"
    ''' <summary>
    ''' Shared by the hour column's display and the conflict hour text, so the two grids show hours
    ''' the same way.
    ''' </summary>
    Private Const cTimeFormat As String = "yyyy/MM/dd HH:mm"
    Private Const cConflictColumnSeverity As String = "Severity"
    Private Const cConflictColumnDesc As String = "Description"

    ''' <summary>
    ''' The row filter texts, in the order of RowFilterTypeEnum.
    ''' </summary>
    Private Shared ReadOnly cRowFilterTexts As String() = {"All hours", "Conflict hours only", "Conflict hours ± 4 hours", "Conflict hours ± 12 hours", "Online hours only"}

#End Region

#Region "Fields"

    ''' <summary>
    ''' Raised after Save, and after Recheck unless the user cancels the prompt; by then the edits
    ''' are written or dropped.
    ''' </summary>
    Public Event RecheckConflictsClicked As EventHandler

    ''' <summary>
    ''' mDI and mMP are set by each ShowData and passed on to the column tags, editors and
    ''' HourEditor.
    ''' </summary>
    Private mDI As DIWrapper
    Private mMP As MonitoringPlan
    Private mFirstDateInQuarter As Date
    Private mConflicts As ConflictCollection
    ''' <summary>
    ''' Nothing until the first ShowData, which is why HasUnsavedEdits tests it for Nothing.
    ''' </summary>
    Private mUnsavedEdits As UnsavedEditDictionary
    ''' <summary>
    ''' Holds one entry per host PID and is rebuilt by each ShowData_Hours; the HourEditor receives
    ''' it, and its changes are mapped back to grid columns through it.
    ''' </summary>
    Private mRelevantPIDs As New RelevantPIDDictionary
    ''' <summary>
    ''' One tag per hour of the quarter, where the array index equals the tag's Index and hour
    ''' offset; the empty start value lets loops over it run before any data is shown.
    ''' </summary>
    Private mHourRowTags As HourRowTag() = {}
    ''' <summary>
    ''' The value and monitor code columns by the item name of their record.
    ''' </summary>
    Private mValueColumns As New Dictionary(Of String, ColumnTag)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Has entries only for records whose data carries monitor codes.
    ''' </summary>
    Private mMCColumns As New Dictionary(Of String, ColumnTag)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The cells now drawn as edited, so ClearEditMarks can undo the marks without scanning the
    ''' grid; MarkCellEdited keeps it free of duplicates.
    ''' </summary>
    Private mEditedCells As New List(Of Xceed.Grid.Cell)
    ''' <summary>
    ''' A bold copy of the grid font, made once and shared by every edited cell.
    ''' </summary>
    Private mEditedFont As Font

    ''' <summary>
    ''' Above zero while the grid is filled in code, so those changes are not taken as edits.
    ''' </summary>
    Private mIgnoreChanges As Integer

#End Region

    ''' <summary>
    ''' The filter list is filled under the ignore counter, so choosing its first entry does not run
    ''' ApplyRowFilter before any hours exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        mEditedFont = New Font(gcHours.Font, FontStyle.Bold)

        mIgnoreChanges += 1
        cboSelectedRowFilter.Items.AddRange(cRowFilterTexts)
        ' The texts are in the enum's order, so an enum value is also the index of its entry.
        cboSelectedRowFilter.SelectedIndex = RowFilterTypeEnum.AllHours
        mIgnoreChanges -= 1
    End Sub

#Region "Public members"

    ''' <summary>
    ''' Setting it checks or unchecks the button, and the CheckedChanged handler then reapplies
    ''' conflict visibility unless changes are being ignored.
    ''' </summary>
    Public Property ShowOnlineWarningConflicts As Boolean
        Get
            Return ButtonShowOnlineWarningConflicts.Checked
        End Get
        Set(ByVal value As Boolean)
            ButtonShowOnlineWarningConflicts.Checked = value
        End Set
    End Property

    Public Property ShowOfflineWarningConflicts As Boolean
        Get
            Return ButtonShowOfflineWarningConflicts.Checked
        End Get
        Set(ByVal value As Boolean)
            ButtonShowOfflineWarningConflicts.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Fills both grids from the loaded data; unsaved edits of an earlier showing are dropped.
    ''' </summary>
    Public Sub ShowData(ByVal di As DIWrapper, ByVal mp As MonitoringPlan, ByVal cfgRecords As BreezeHourlyConfigDictionary, _
                        ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, _
                        ByVal conflicts As ConflictCollection, ByVal unitFolder As String, ByVal progress As IProgress)
        ' The fields must be set before the grids are built, because the column tags, editors and
        ' relevant PIDs read mDI.
        mDI = di
        mMP = mp
        mFirstDateInQuarter = firstDateInQuarter
        mConflicts = conflicts
        ' A new dictionary drops any earlier edits; the cells in mEditedCells belong to the grid
        ' that is about to be cleared, so emptying the list is enough.
        mUnsavedEdits = New UnsavedEditDictionary(di)
        mEditedCells.Clear()

        ' Values set while the grid fills must not reach DataCell_ValueChanged as edits; the
        ' Finally keeps the counter balanced if filling throws.
        mIgnoreChanges += 1
        Try
            ShowData_Hours(cfgRecords, rawHourlyData, progress)
            ' The conflicts are built after the hours because each conflict is matched to a row in
            ' mHourRowTags and to columns in the column dictionaries.
            ShowData_Conflicts()
            ' This runs last because it reads the hour flags that the conflict pass set, and it
            ' applies the row filter.
            ApplyConflictVisibility()
        Finally
            mIgnoreChanges -= 1
        End Try
        ' Done is reached only when filling completes without an exception.
        progress.Done()
    End Sub

    Public ReadOnly Property HasUnsavedEdits As Boolean
        Get
            ' False before the first ShowData and after all edits are saved or dropped.
            Return mUnsavedEdits IsNot Nothing AndAlso mUnsavedEdits.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Writes the unsaved edits to the host. When askUserFirst, the user may also drop them (No)
    ''' or keep them unsaved (Cancel, which sets cancel).
    ''' </summary>
    Public Sub SaveAllEdits(Optional ByVal askUserFirst As Boolean = False, Optional ByRef cancel As Boolean = False)
        ' Reset so the caller sees True only when the user picks Cancel.
        cancel = False
        ' With nothing unsaved the user is not asked and nothing is written.
        If Not HasUnsavedEdits Then Exit Sub

        If askUserFirst Then
            Select Case MsgBox("Save the changes made to the hourly data?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Application.ProductName)
                Case MsgBoxResult.Cancel
                    cancel = True
                    Exit Sub
                Case MsgBoxResult.No
                    ' No drops the kept edits and the bold marks.
                    mUnsavedEdits.Clear()
                    ClearEditMarks()
                    Exit Sub
            End Select
        End If

        ' The wait cursor covers the host write; SaveAll gets the parent form.
        Me.UseWaitCursor = True
        mUnsavedEdits.SaveAll(Me.ParentForm)
        ClearEditMarks()
        Me.UseWaitCursor = False
    End Sub

#End Region

#Region "Hours grid"

    ''' <summary>
    ''' Columns come from the records in user-friendly order: a value column for each, plus a
    ''' monitor code column where the data has codes. One row per hour of the quarter is then filled
    ''' from the same data, and online state and cumulative operating hours are worked out per hour.
    ''' </summary>
    Private Sub ShowData_Hours(ByVal cfgRecords As BreezeHourlyConfigDictionary, ByVal rawHourlyData As DPADictionary, ByVal progress As IProgress)
        gcHours.Clear()
        gcHours.AllowCellNavigation = True
        gcHours.SelectionMode = SelectionMode.MultiExtended
        gcHours.Trimming = StringTrimming.EllipsisCharacter
        ' Relevant PIDs and column maps start empty, so nothing from an earlier showing stays in
        ' them.
        mRelevantPIDs = New RelevantPIDDictionary
        mValueColumns.Clear()
        mMCColumns.Clear()

        Dim header As New Xceed.Grid.ColumnManagerRow
        header.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        header.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        gcHours.FixedHeaderRows.Add(header)

        ' The fixed, read-only hour column stays in view while the data columns scroll.
        Dim tsColumn As New Xceed.Grid.Column(cTStampColumn, GetType(Date))
        tsColumn.Title = "Hour"
        tsColumn.FormatSpecifier = cTimeFormat
        tsColumn.ReadOnly = True
        tsColumn.Fixed = True
        tsColumn.Width = 110
        gcHours.Columns.Add(tsColumn)

        ' One viewer draws the conflict marks of every data cell.
        Dim viewer As New CustomTextViewer(cConflictBackColorWarning, cConflictBackColorSerious)
        ' One monitor code editor serves every MC column; it is created only when the first such
        ' column appears.
        Dim mcEditor As MCComboboxEditor = Nothing
        ' These two lists run in parallel: columnTags(i) belongs with columnDPAs(i), and an MC
        ' column repeats its record's data.
        Dim columnTags As New List(Of ColumnTag)
        Dim columnDPAs As New List(Of IDPA)
        For Each rec As BreezeHourlyConfigRecord In cfgRecords.GetUserFriendlySortedList()
            Dim dpa As IDPA = rawHourlyData.ItemOrNothing(rec.ItemName)
            ' A record with no loaded data gets no column.
            If dpa Is Nothing Then Continue For

            ' Numeric data gives a TermiteDecimal column and other data a String column, and
            ' DataCell_ValueChanging converts input to match.
            Dim valueColumn As New Xceed.Grid.Column(rec.ItemName, If(dpa.IsDPANumeric, GetType(TermiteDecimal), GetType(String)))
            valueColumn.Title = rec.UserFriendlyItemName
            valueColumn.BackColor = GetColumnColor(rec)
            valueColumn.CellViewerManager = viewer
            If dpa.IsDPANumeric Then valueColumn.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
            gcHours.Columns.Add(valueColumn)

            Dim mcColumn As Xceed.Grid.Column = Nothing
            If dpa.IsDataPointTypeIMonitorCode Then
                mcColumn = New Xceed.Grid.Column(rec.ItemName & cMCColumnSuffix, GetType(Integer))
                mcColumn.Title = "MC"
                mcColumn.BackColor = valueColumn.BackColor
                mcColumn.CellViewerManager = viewer
                mcColumn.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
                If mcEditor Is Nothing Then mcEditor = New MCComboboxEditor(mDI)
                mcColumn.CellEditorManager = mcEditor
                gcHours.Columns.Add(mcColumn)
            End If

            ' A host PID is one relevant PID, whichever records read it.
            Dim rp As RelevantPID = Nothing
            ' Only records read from a host PID get a relevant PID; others keep Nothing, and
            ' DataCell_ValueChanged records no edits for them.
            If rec.DataSourceType = DataSourceTypeEnum.IOPID Then
                rp = mRelevantPIDs.ItemOrNothing(rec.DataSourcePID)
                ' When several records read the same PID, the first one's value and MC columns are
                ' kept in the RelevantPID, so HourEditor changes update only those columns.
                If rp Is Nothing Then
                    rp = New RelevantPID(mDI, rec.DataSourcePID, valueColumn, mcColumn)
                    mRelevantPIDs.Add(rp)
                End If
            End If

            ' False marks this tag as a value column, not a monitor code column.
            Dim valueTag As New ColumnTag(mDI, valueColumn, rec, False, dpa, rp)
            SetupDataColumn(valueTag, header)
            ' Editable process code PIDs get a process code picker; the MATS flag parameter uses
            ' MATS grouping and every other parameter uses Permit.
            If rp IsNot Nothing AndAlso rp.IsProcessCodePID AndAlso valueTag.CanEdit Then
                valueColumn.CellEditorManager = New PCComboBoxEditor(mDI, If(rec.Parameter = BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, GridPCGrouping.MATS, GridPCGrouping.Permit))
            End If
            ' Assigning by index rather than with Add means a repeated item name replaces the
            ' earlier column instead of throwing.
            mValueColumns(rec.ItemName) = valueTag
            columnTags.Add(valueTag)
            columnDPAs.Add(dpa)
            If mcColumn IsNot Nothing Then
                Dim mcTag As New ColumnTag(mDI, mcColumn, rec, True, dpa, rp)
                SetupDataColumn(mcTag, header)
                mMCColumns(rec.ItemName) = mcTag
                columnTags.Add(mcTag)
                columnDPAs.Add(dpa)
            End If
        Next

        ' Handlers on the template's cells hear the cells of every data row.
        For Each dc As Xceed.Grid.Cell In gcHours.DataRowTemplate.Cells
            AddHandler dc.MouseEnter, AddressOf DataCell_MouseEnter
            AddHandler dc.MouseLeave, AddressOf DataCell_MouseLeave
            AddHandler dc.EnteringEdit, AddressOf DataCell_EnteringEdit
            AddHandler dc.ValueChanging, AddressOf DataCell_ValueChanging
            AddHandler dc.ValueChanged, AddressOf DataCell_ValueChanged
        Next
        gcHours.DataRowTemplate.RowSelector = New NumberedRowSelector(RowNumberTypeEnum.OpHours)

        ' Online hours come from the unit, stack or pipe op times; without any, online does not apply.
        Dim opTimes As New List(Of IDPANumeric)
        ' Only value columns flagged as unit, stack or pipe op time with numeric data count toward
        ' online; MC columns for the same data are skipped.
        For i As Integer = 0 To columnTags.Count - 1
            If columnTags(i).IsUSPOpTimeColumn AndAlso Not columnTags(i).ContainsMCData AndAlso columnDPAs(i).IsDPANumeric Then
                opTimes.Add(CType(columnDPAs(i), IDPANumeric))
            End If
        Next

        ' The hour count comes from CalendarRoutines, and it sizes both the tag array and the
        ' progress range.
        Dim hourCount As Integer = CalendarRoutines.GetHoursInQuarter(mFirstDateInQuarter)
        Dim tags(hourCount - 1) As HourRowTag
        Dim opHours As Integer = 0
        progress.UpdateProgress(0, hourCount, "Formatting hourly data...")
        ' BeginInit and EndInit batch the many row additions, so the grid does not update for each
        ' one.
        gcHours.BeginInit()
        For h As Integer = 0 To hourCount - 1
            Dim row As Xceed.Grid.DataRow = gcHours.DataRows.AddNew()
            Dim tag As New HourRowTag
            ' Hour h is the first date plus h hours, e.g. h = 25 is 01:00 on the second day; Index
            ' keeps h for sorting in ShowHourEditor.
            tag.TStamp = mFirstDateInQuarter.AddHours(h)
            tag.HourRow = row
            tag.Index = h
            tag.TStampCell = CType(row.Cells(tsColumn.Index), Xceed.Grid.DataCell)
            tag.TStampCell.Value = tag.TStamp

            For i As Integer = 0 To columnTags.Count - 1
                Dim dpa As IDPA = columnDPAs(i)
                ' An index outside the data leaves the cell empty, which covers data that starts
                ' late or ends early in the quarter.
                Dim idx As Integer = dpa.IndexForTimestamp(tag.TStamp)
                If idx < 0 OrElse idx >= dpa.Count Then Continue For
                Dim cell As Xceed.Grid.Cell = row.Cells(columnTags(i).Col.Index)
                If columnTags(i).ContainsMCData Then
                    ' The MC column is typed Integer, so the code is stored as an Integer.
                    cell.Value = CInt(dpa.GetMC(idx))
                ElseIf dpa.IsDPANumeric Then
                    cell.Value = CType(dpa, IDPANumeric).GetValue_Decimal(idx)
                Else
                    Dim value As Object = dpa.GetValue(idx)
                    ' A missing value leaves the cell empty instead of holding the text of
                    ' Nothing.
                    If value IsNot Nothing Then cell.Value = value.ToString()
                End If
            Next

            ' With no op time data, every hour is marked online-not-applicable and is counted as
            ' an operating hour.
            If opTimes.Count = 0 Then
                tag.IsOnlineNA = True
            Else
                ' An hour is online when any op time is above zero, and online-null only when some
                ' op time is null and none is positive. With a null and a zero, the hour is null
                ' and not online; with a null and 0.5, it is online. Op times with no entry for
                ' the hour are ignored.
                Dim anyNull As Boolean = False
                For Each opTime As IDPANumeric In opTimes
                    Dim idx As Integer = opTime.IndexForTimestamp(tag.TStamp)
                    If idx < 0 OrElse idx >= opTime.Count Then Continue For
                    Dim value As TermiteDecimal = opTime.GetValue_Decimal(idx)
                    If Not value.HasValue Then
                        anyNull = True
                    ElseIf value.Value > 0 Then
                        tag.IsOnline = True
                    End If
                Next
                tag.IsOnlineNull = anyNull AndAlso Not tag.IsOnline
            End If
            ' The count runs through the quarter, e.g. online, offline, online gives 1, 1, 2.
            If tag.IsOnline OrElse tag.IsOnlineNA Then opHours += 1
            tag.CumulativeOpHoursCount = opHours

            ' The tag on the row is how the cell handlers, filters and conflicts find the hour.
            row.Tag = tag
            row.EndEdit()
            tags(h) = tag
            ' Progress is reported every 168 hours, once a week of rows, and not on every row.
            If h Mod 168 = 0 Then progress.UpdateProgress(h, hourCount)
        Next
        gcHours.EndInit()
        ' The array is published only once fully built, which the conflict pass and filters need.
        mHourRowTags = tags
        ' Fitting runs after all columns exist, so long wrapped titles get enough height.
        header.Height = header.GetFittedHeight(Xceed.Grid.AutoHeightMode.InRowsWithText)
    End Sub

    ''' <summary>
    ''' Tags a data column and sizes it to its title. A column is read-only unless its PID, or the
    ''' PIDs its data is computed from, can be written.
    ''' </summary>
    Private Sub SetupDataColumn(ByVal tag As ColumnTag, ByVal header As Xceed.Grid.ColumnManagerRow)
        ' Cell handlers reach this tag through ParentColumn.Tag.
        tag.Col.Tag = tag
        ' MC columns keep their plain integer display.
        If Not tag.ContainsMCData Then tag.Col.FormatSpecifier = tag.FormatSpecifier
        ' A column that can only edit the underlying data stays writable, so DataCell_EnteringEdit
        ' fires and opens the HourEditor in its place.
        tag.Col.ReadOnly = Not (tag.CanEdit OrElse tag.CanEditUnderlyingData)
        ' The width is the title width plus 12, but never below 50; e.g. an 80-pixel title gives
        ' 92.
        tag.Col.Width = Math.Max(50, TextRenderer.MeasureText(tag.Col.Title, gcHours.Font).Width + 12)
    End Sub

    ''' <summary>
    ''' Maps a record's parameter group to a column color, and the MC column copies it; groups not
    ''' listed get white.
    ''' </summary>
    Private Shared Function GetColumnColor(ByVal rec As BreezeHourlyConfigRecord) As Color
        Select Case rec.ParameterGroup
            Case BreezeHourlyParameterGroupEnum.NOxppm, BreezeHourlyParameterGroupEnum.NOxRate
                Return CommonColors.Color_NOx
            Case BreezeHourlyParameterGroupEnum.SO2ppm, BreezeHourlyParameterGroupEnum.SO2RateF23, BreezeHourlyParameterGroupEnum.SO2RateCEM
                Return CommonColors.Color_SO2
            Case BreezeHourlyParameterGroupEnum.CO2
                Return CommonColors.Color_CO2
            Case BreezeHourlyParameterGroupEnum.O2Dry, BreezeHourlyParameterGroupEnum.O2Wet
                Return CommonColors.Color_O2
            Case BreezeHourlyParameterGroupEnum.Flow, BreezeHourlyParameterGroupEnum.FLOW_LBH_
                Return CommonColors.Color_Flow
            Case BreezeHourlyParameterGroupEnum.Moisture
                Return CommonColors.Color_Moisture
            Case BreezeHourlyParameterGroupEnum.Gas, BreezeHourlyParameterGroupEnum.FuelFlowRate
                Return CommonColors.Color_GasPNG
            Case BreezeHourlyParameterGroupEnum.Oil, BreezeHourlyParameterGroupEnum.HeatInputOil
                Return CommonColors.Color_OilDSL
            Case BreezeHourlyParameterGroupEnum.Unit
                Return CommonColors.Color_Unit
            Case Else
                Return Color.White
        End Select
    End Function

#End Region

#Region "Conflicts grid"

    ''' <summary>
    ''' Builds the conflict list: severity, hour and description. Each conflict is tied to its hour
    ''' row and cells, and the filter buttons show the count of each severity, taking a missing
    ''' collection as zero.
    ''' </summary>
    Private Sub ShowData_Conflicts()
        gcConflicts.Clear()
        gcConflicts.Trimming = StringTrimming.EllipsisCharacter

        Dim header As New Xceed.Grid.ColumnManagerRow
        header.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        gcConflicts.FixedHeaderRows.Add(header)

        Dim column As New Xceed.Grid.Column(cConflictColumnSeverity, GetType(String))
        column.Width = 100
        gcConflicts.Columns.Add(column)
        column = New Xceed.Grid.Column(cTStampColumn, GetType(String))
        column.Title = "Hour"
        column.Width = 110
        gcConflicts.Columns.Add(column)
        column = New Xceed.Grid.Column(cConflictColumnDesc, GetType(String))
        column.Width = 800
        gcConflicts.Columns.Add(column)

        Dim count As Integer = 0
        If mConflicts IsNot Nothing Then count = mConflicts.Count
        ButtonShowSeriousConflicts.Text = String.Format("{0} Serious", If(mConflicts Is Nothing, 0, mConflicts.CountOfSerious))
        ButtonShowOnlineWarningConflicts.Text = String.Format("{0} Online Warnings", If(mConflicts Is Nothing, 0, mConflicts.CountOfOnlineWarnings))
        ButtonShowOfflineWarningConflicts.Text = String.Format("{0} Offline Warnings", If(mConflicts Is Nothing, 0, mConflicts.CountOfOfflineWarnings))
        ButtonShowInfoConflicts.Text = String.Format("{0} Info", If(mConflicts Is Nothing, 0, mConflicts.CountOfInfo))
        ' With no conflicts there are no data rows, only a text row, so the later visibility and
        ' navigation code finds nothing to work on.
        If count = 0 Then
            gcConflicts.HeaderRows.Add(New Xceed.Grid.TextRow("No conflicts found"))
            Exit Sub
        End If

        ' Conflicts are matched to hours by the exact timestamp of each hour.
        Dim rowsByHour As New Dictionary(Of Date, HourRowTag)
        For Each htag As HourRowTag In mHourRowTags
            rowsByHour(htag.TStamp) = htag
        Next

        ' Listed in time order, all-hours conflicts first; the caller's collection keeps its order.
        Dim sorted As New List(Of OneConflict)(mConflicts)
        sorted.Sort()
        For Each conflict As OneConflict In sorted
            Dim row As Xceed.Grid.DataRow = gcConflicts.DataRows.AddNew()
            row.Cells(cConflictColumnSeverity).Value = GetSeverityText(conflict.Severity)
            row.Cells(cConflictColumnSeverity).BackColor = GetSeverityColor(conflict.Severity)
            row.Cells(cTStampColumn).Value = conflict.TStampString(cTimeFormat)
            row.Cells(cConflictColumnDesc).Value = conflict.Desc

            Dim ctag As New ConflictRowTag
            ctag.Conflict = conflict
            ctag.ConflictRow = row
            Dim htag As HourRowTag = Nothing
            ' The conflict time is cut down to its whole hour, e.g. 10:37 matches the 10:00 row.
            ' All-hours conflicts and hours outside the quarter get no HourRow, so choosing them
            ' does not scroll.
            If Not conflict.AllHours AndAlso rowsByHour.TryGetValue(conflict.TStamp.Date.AddHours(conflict.TStamp.Hour), htag) Then
                ctag.HourRow = htag.HourRow
                MarkHourWithConflict(htag, row, conflict)
            End If
            ' The tag carries the conflict for visibility and the hour row for navigation.
            row.Tag = ctag
            row.EndEdit()
        Next
    End Sub

    ''' <summary>
    ''' Notes the conflict on its hour: the row's conflict list and flags, and the tooltips of the
    ''' time cell and the cells of the affected items.
    ''' </summary>
    Private Sub MarkHourWithConflict(ByVal htag As HourRowTag, ByVal conflictRow As Xceed.Grid.DataRow, ByVal conflict As OneConflict)
        ' Each conflict on the hour grows the array by one, in sorted conflict order.
        If htag.ConflictRows Is Nothing Then
            htag.ConflictRows = {conflictRow}
        Else
            ReDim Preserve htag.ConflictRows(htag.ConflictRows.Length)
            htag.ConflictRows(htag.ConflictRows.Length - 1) = conflictRow
        End If
        ' The flags only add up; an hour can have several kinds at once.
        Select Case conflict.Severity
            Case ConflictSeverity.Serious
                htag.HasSeriousConflict = True
            Case ConflictSeverity.OnlineWarning
                htag.HasOnlineWarningConflict = True
            Case ConflictSeverity.OfflineWarning
                htag.HasOfflineWarningConflict = True
            Case ConflictSeverity.Info
                htag.HasInfoConflict = True
        End Select

        ' The time cell always gets the tooltip, but an item cell gets it only when its column
        ' exists; names not in the grid are skipped.
        AddConflictToCell(htag.TStampCell, conflict)
        If conflict.AffectedItemNames Is Nothing Then Exit Sub
        For Each item As OneConflict.OneConflictItemName In conflict.AffectedItemNames
            Dim ctag As ColumnTag = Nothing
            If item.IsValueAffected AndAlso mValueColumns.TryGetValue(item.ItemName, ctag) Then
                AddConflictToCell(htag.HourRow.Cells(ctag.Col.Index), conflict)
            End If
            If item.IsMCAffected AndAlso mMCColumns.TryGetValue(item.ItemName, ctag) Then
                AddConflictToCell(htag.HourRow.Cells(ctag.Col.Index), conflict)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each severity keeps its own tooltip text, so GetToolTip can leave out unchecked kinds; a
    ''' severity outside the four is ignored.
    ''' </summary>
    Private Shared Sub AddConflictToCell(ByVal cell As Xceed.Grid.Cell, ByVal conflict As OneConflict)
        Dim tag As CellTag = GetCellTag(cell)
        Select Case conflict.Severity
            Case ConflictSeverity.Serious
                tag.SeriousToolTip = AppendLine(tag.SeriousToolTip, conflict.Desc)
            Case ConflictSeverity.OnlineWarning
                tag.OnlineWarningToolTip = AppendLine(tag.OnlineWarningToolTip, conflict.Desc)
            Case ConflictSeverity.OfflineWarning
                tag.OfflineWarningToolTip = AppendLine(tag.OfflineWarningToolTip, conflict.Desc)
            Case ConflictSeverity.Info
                tag.InfoToolTip = AppendLine(tag.InfoToolTip, conflict.Desc)
        End Select
    End Sub

    ''' <summary>
    ''' Joins with a line break unless the text is empty, e.g. "A" and "B" give "A", a break, then
    ''' "B"; empty and "B" give just "B".
    ''' </summary>
    Private Shared Function AppendLine(ByVal text As String, ByVal line As String) As String
        If String.IsNullOrEmpty(text) Then Return line
        Return text & vbCrLf & line
    End Function

    ''' <summary>
    ''' Creates the cell tag the first time it is needed, so cells without conflicts or edits have
    ''' no tag.
    ''' </summary>
    Private Shared Function GetCellTag(ByVal cell As Xceed.Grid.Cell) As CellTag
        Dim tag As CellTag = TryCast(cell.Tag, CellTag)
        If tag Is Nothing Then
            tag = New CellTag
            cell.Tag = tag
        End If
        Return tag
    End Function

    ''' <summary>
    ''' An unknown severity gets empty text.
    ''' </summary>
    Private Shared Function GetSeverityText(ByVal severity As ConflictSeverity) As String
        Select Case severity
            Case ConflictSeverity.Serious
                Return "Serious"
            Case ConflictSeverity.OnlineWarning
                Return "Online warning"
            Case ConflictSeverity.OfflineWarning
                Return "Offline warning"
            Case ConflictSeverity.Info
                Return "Info"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Both warning kinds share one color; an unknown severity gets Color.Empty, which leaves the
    ''' cell uncolored.
    ''' </summary>
    Private Shared Function GetSeverityColor(ByVal severity As ConflictSeverity) As Color
        Select Case severity
            Case ConflictSeverity.Serious
                Return cConflictBackColorSerious
            Case ConflictSeverity.OnlineWarning, ConflictSeverity.OfflineWarning
                Return cConflictBackColorWarning
            Case ConflictSeverity.Info
                Return cConflictBackColorInfo
            Case Else
                Return Color.Empty
        End Select
    End Function

    ''' <summary>
    ''' The two warning kinds go through the public properties; an unknown severity is always shown.
    ''' </summary>
    Private Function IsSeverityShown(ByVal severity As ConflictSeverity) As Boolean
        Select Case severity
            Case ConflictSeverity.Serious
                Return ButtonShowSeriousConflicts.Checked
            Case ConflictSeverity.OnlineWarning
                Return ShowOnlineWarningConflicts
            Case ConflictSeverity.OfflineWarning
                Return ShowOfflineWarningConflicts
            Case ConflictSeverity.Info
                Return ButtonShowInfoConflicts.Checked
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Shows the conflicts of the checked kinds, colors the time cells of their hours and filters
    ''' the hours again.
    ''' </summary>
    Private Sub ApplyConflictVisibility()
        For Each row As Xceed.Grid.DataRow In gcConflicts.DataRows
            Dim ctag As ConflictRowTag = TryCast(row.Tag, ConflictRowTag)
            If ctag IsNot Nothing Then row.Visible = IsSeverityShown(ctag.Conflict.Severity)
        Next
        gcHours.BeginInit()
        For Each htag As HourRowTag In mHourRowTags
            Dim back As Color = Color.Empty
            ' The highest checked severity decides the color: serious, then either warning, then
            ' info. An hour with serious and info conflicts and only info checked gets the info
            ' color; Color.Empty clears an earlier color.
            If htag.HasSeriousConflict AndAlso IsSeverityShown(ConflictSeverity.Serious) Then
                back = cConflictBackColorSerious
            ElseIf (htag.HasOnlineWarningConflict AndAlso ShowOnlineWarningConflicts) OrElse (htag.HasOfflineWarningConflict AndAlso ShowOfflineWarningConflicts) Then
                back = cConflictBackColorWarning
            ElseIf htag.HasInfoConflict AndAlso IsSeverityShown(ConflictSeverity.Info) Then
                back = cConflictBackColorInfo
            End If
            htag.TStampCell.BackColor = back
        Next
        gcHours.EndInit()
        ' The filter is run again because the conflict hour filters depend on which severities are
        ' checked.
        ApplyRowFilter()
    End Sub

    ''' <summary>
    ''' All hours, or any index not handled here, leaves the filter as Nothing so every hour shows;
    ''' the list text is passed to the filter as its key.
    ''' </summary>
    Private Sub ApplyRowFilter()
        Dim filter As IRowFilter = Nothing
        Dim key As String = cboSelectedRowFilter.Text
        Select Case CType(cboSelectedRowFilter.SelectedIndex, RowFilterTypeEnum)
            Case RowFilterTypeEnum.ConflictHoursOnly
                filter = NewConflictHoursFilter(key, 0)
            Case RowFilterTypeEnum.ConflictsPlus4Hours
                filter = NewConflictHoursFilter(key, 4)
            Case RowFilterTypeEnum.ConflictsPlus12Hours
                filter = NewConflictHoursFilter(key, 12)
            Case RowFilterTypeEnum.OnlineHoursOnly
                filter = New RowFilterOnlineHours(key, gcHours, mHourRowTags)
        End Select

        gcHours.BeginInit()
        ' Every row is shown first and then the filter's rows are hidden, so rows an earlier
        ' filter hid come back.
        For Each htag As HourRowTag In mHourRowTags
            htag.HourRow.Visible = True
        Next
        If filter IsNot Nothing Then
            For Each row As Xceed.Grid.DataRow In filter.RowsToHide
                row.Visible = False
            Next
        End If
        gcHours.EndInit()
    End Sub

    ''' <summary>
    ''' Only checked severities count as conflict hours; the number adds that many hours before and
    ''' after each one to the rows kept.
    ''' </summary>
    Private Function NewConflictHoursFilter(ByVal key As String, ByVal numberHoursBeforeAfter As Integer) As IRowFilter
        Return New RowFilterConflictHours(key, gcHours, mHourRowTags, numberHoursBeforeAfter,
                                          IsSeverityShown(ConflictSeverity.Serious), ShowOnlineWarningConflicts,
                                          ShowOfflineWarningConflicts, IsSeverityShown(ConflictSeverity.Info))
    End Function

#End Region

#Region "Editing"

    ''' <summary>
    ''' The counter form lets guarded sections nest, ShowData inside the constructor's guard for
    ''' instance.
    ''' </summary>
    Private ReadOnly Property IgnoreChanges As Boolean
        Get
            Return mIgnoreChanges <> 0
        End Get
    End Property

    ''' <summary>
    ''' A cell whose PID can't be written, but whose data is computed from PIDs that can, opens the
    ''' HourEditor for its hour instead.
    ''' </summary>
    Private Sub DataCell_EnteringEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        ' Columns the user can edit go on with normal editing; all others are refused here.
        Dim dc As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If dc Is Nothing Then Exit Sub
        Dim ctag As ColumnTag = TryCast(dc.ParentColumn.Tag, ColumnTag)
        Dim htag As HourRowTag = TryCast(dc.ParentRow.Tag, HourRowTag)
        If ctag Is Nothing OrElse htag Is Nothing OrElse ctag.CanEdit Then Exit Sub
        e.Cancel = True
        ' The HourEditor is opened for just the cell's hour.
        If ctag.CanEditUnderlyingData Then ShowHourEditor(New List(Of HourRowTag) From {htag})
    End Sub

    ''' <summary>
    ''' Turns an entered value into the column's type: a monitor code, or a number for a numeric
    ''' column (blank for none); anything else is refused.
    ''' </summary>
    Private Sub DataCell_ValueChanging(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        ' Values set in code are not checked, which covers grid filling and HourEditor changes.
        If IgnoreChanges Then Exit Sub
        Dim dc As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If dc Is Nothing Then Exit Sub
        Dim ctag As ColumnTag = TryCast(dc.ParentColumn.Tag, ColumnTag)
        If ctag Is Nothing Then Exit Sub

        If ctag.ContainsMCData Then
            ' The value must be numeric and a known monitor code, so "abc" or an unknown number is
            ' refused. CInt rounds a fraction, e.g. "2.5" becomes 2.
            If e.NewValue Is Nothing OrElse Not IsNumeric(e.NewValue) OrElse Not MCFunctions.IsMonitorCode(CType(CInt(e.NewValue), MCFunctions.MCEnum)) Then
                MsgBox("Invalid monitor code.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            Else
                e.NewValue = CInt(e.NewValue)
            End If
        ElseIf dc.ParentColumn.DataType Is GetType(TermiteDecimal) AndAlso Not TypeOf e.NewValue Is TermiteDecimal Then
            Dim text As String = If(e.NewValue Is Nothing, "", e.NewValue.ToString().Trim())
            ' Blank input becomes the null decimal, so a value can be cleared.
            If text = "" Then
                e.NewValue = TermiteDecimal.Null
            ElseIf IsNumeric(text) Then
                e.NewValue = New TermiteDecimal(CDec(text))
            Else
                MsgBox("Invalid numeric value.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps an edit of a value or monitor code as an unsaved edit of its PID and hour.
    ''' </summary>
    Private Sub DataCell_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Edits applied in code are skipped here; ShowHourEditor records those itself.
        If IgnoreChanges Then Exit Sub
        Dim dc As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If dc Is Nothing Then Exit Sub
        Dim ctag As ColumnTag = TryCast(dc.ParentColumn.Tag, ColumnTag)
        Dim htag As HourRowTag = TryCast(dc.ParentRow.Tag, HourRowTag)
        ' Columns without a relevant PID cannot be written, so their edits are not kept.
        If ctag Is Nothing OrElse htag Is Nothing OrElse ctag.RelevantPID Is Nothing Then Exit Sub

        If ctag.ContainsMCData Then
            ' A later edit of the same PID and hour goes to the same dictionary call, which
            ' handles the repeat.
            mUnsavedEdits.AddEditedMC(ctag.RelevantPID.PID, htag.TStamp, CType(CInt(dc.Value), MCFunctions.MCEnum))
        Else
            ' Kept as text, as the HourEditor keeps its edits and GetVMC reads them.
            mUnsavedEdits.AddEditedValue(ctag.RelevantPID.PID, htag.TStamp, If(dc.Value Is Nothing, "", dc.Value.ToString()))
        End If
        ' The mark shows the user which cells will be written on save.
        MarkCellEdited(dc)
    End Sub

    ''' <summary>
    ''' The flag, color and bold font mark the cell; the list remembers it once for ClearEditMarks.
    ''' </summary>
    Private Sub MarkCellEdited(ByVal cell As Xceed.Grid.Cell)
        GetCellTag(cell).IsEdited = True
        cell.ForeColor = CommonColors.Color_Edited
        cell.Font = mEditedFont
        If Not mEditedCells.Contains(cell) Then mEditedCells.Add(cell)
    End Sub

    ''' <summary>
    ''' Color.Empty and a Nothing font remove the cell's own settings, so its ordinary look returns.
    ''' </summary>
    Private Sub ClearEditMarks()
        For Each cell As Xceed.Grid.Cell In mEditedCells
            GetCellTag(cell).IsEdited = False
            cell.ForeColor = Color.Empty
            cell.Font = Nothing
        Next
        mEditedCells.Clear()
    End Sub

    ''' <summary>
    ''' Edits the relevant PIDs of the given hours in the HourEditor. Its changes are made in every
    ''' one of the hours.
    ''' </summary>
    Private Sub ShowHourEditor(ByVal hours As List(Of HourRowTag))
        ' With no hours there is nothing to apply the changes to, so the dialog is not shown.
        If hours.Count = 0 Then
            MsgBox("Please select the hours to edit.", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        ' Sorting by Index makes the first and last timestamps the range ends in the description.
        ' The range need not be contiguous: selecting hours 3, 7 and 9 reads "3 hours from" hour 3
        ' "to" hour 9.
        hours.Sort(Function(x, y) x.Index.CompareTo(y.Index))
        Dim tstamps As Date() = hours.Select(Function(h) h.TStamp).ToArray()
        Dim description As String
        If tstamps.Length = 1 Then
            description = String.Format("Hour {0:yyyy/MM/dd HH:mm}.", tstamps(0))
        Else
            description = String.Format("{0} hours from {1:yyyy/MM/dd HH:mm} to {2:yyyy/MM/dd HH:mm}.", tstamps.Length, tstamps(0), tstamps(tstamps.Length - 1))
        End If

        Using dlg As New HourEditor
            ' The dialog gets the current unsaved edits and relevant PIDs, so it can show values
            ' already changed.
            dlg.Setup(mDI, mMP, mFirstDateInQuarter, mRelevantPIDs, mUnsavedEdits, tstamps, description)
            dlg.ShowDialog(Me)
            ' A cancelled dialog changes neither the edits nor the grid.
            If dlg.Cancelled Then Exit Sub

            ' Cells are set in code here and the edits are added directly, so
            ' DataCell_ValueChanged must skip them.
            mIgnoreChanges += 1
            Try
                ' Each change is applied to every chosen hour. A PID without grid columns still
                ' gets the edit, only without a cell to show it.
                For Each ue As UnsavedEdit In dlg.GetChanges()
                    Dim rp As RelevantPID = mRelevantPIDs.ItemOrNothing(ue.PID)
                    For Each htag As HourRowTag In hours
                        If ue.IsValue Then
                            mUnsavedEdits.AddEditedValue(ue.PID, htag.TStamp, ue.NewValue)
                            If rp IsNot Nothing AndAlso rp.ValueColumn IsNot Nothing Then
                                Dim cell As Xceed.Grid.Cell = htag.HourRow.Cells(rp.ValueColumn.Index)
                                cell.Value = ToColumnValue(rp.ValueColumn, ue.NewValue)
                                MarkCellEdited(cell)
                            End If
                        Else
                            ' A monitor code change goes to the MC column, which holds it as an
                            ' Integer.
                            mUnsavedEdits.AddEditedMC(ue.PID, htag.TStamp, CType(ue.NewValue, MCFunctions.MCEnum))
                            If rp IsNot Nothing AndAlso rp.MCColumn IsNot Nothing Then
                                Dim cell As Xceed.Grid.Cell = htag.HourRow.Cells(rp.MCColumn.Index)
                                cell.Value = CInt(ue.NewValue)
                                MarkCellEdited(cell)
                            End If
                        End If
                    Next
                Next
            Finally
                mIgnoreChanges -= 1
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A value of the HourEditor (text) as the grid column holds it.
    ''' </summary>
    Private Shared Function ToColumnValue(ByVal column As Xceed.Grid.Column, ByVal value As Object) As Object
        ' Non-decimal columns and values already TermiteDecimal pass unchanged; blank becomes null
        ' and numeric text becomes a decimal. Any other text is returned as it is.
        If column.DataType IsNot GetType(TermiteDecimal) OrElse TypeOf value Is TermiteDecimal Then Return value
        Dim text As String = If(value Is Nothing, "", value.ToString().Trim())
        If text = "" Then Return TermiteDecimal.Null
        If IsNumeric(text) Then Return New TermiteDecimal(CDec(text))
        Return value
    End Function

    ''' <summary>
    ''' Uses the selected rows that carry hour tags, falls back to the current row, and returns an
    ''' empty list when there is neither.
    ''' </summary>
    Private Function SelectedHours() As List(Of HourRowTag)
        Dim hours As New List(Of HourRowTag)
        For Each row As Xceed.Grid.Row In gcHours.SelectedRows
            Dim htag As HourRowTag = TryCast(row.Tag, HourRowTag)
            If htag IsNot Nothing Then hours.Add(htag)
        Next
        If hours.Count = 0 AndAlso gcHours.CurrentRow IsNot Nothing Then
            Dim htag As HourRowTag = TryCast(gcHours.CurrentRow.Tag, HourRowTag)
            If htag IsNot Nothing Then hours.Add(htag)
        End If
        Return hours
    End Function

#End Region

#Region "Control events"

    Private Sub ButtonEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEdit.Click
        ShowHourEditor(SelectedHours())
    End Sub

    ''' <summary>
    ''' Saves, then has the data and conflicts loaded again.
    ''' </summary>
    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        ' Validating child controls first lets a cell still in edit finish, so its edit is counted
        ' before HasUnsavedEdits is checked.
        Me.ValidateChildren()
        ' With nothing to save, no save runs and no reload is asked for.
        If Not HasUnsavedEdits Then Exit Sub
        SaveAllEdits(False)
        RaiseEvent RecheckConflictsClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub ButtonRecheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRecheck.Click
        Me.ValidateChildren()
        Dim cancel As Boolean = False
        ' The user is asked first. No drops the edits and still rechecks, while Cancel stops
        ' before the event.
        SaveAllEdits(True, cancel)
        If cancel Then Exit Sub
        RaiseEvent RecheckConflictsClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub ButtonShowConflicts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles ButtonShowSeriousConflicts.CheckedChanged, ButtonShowOnlineWarningConflicts.CheckedChanged, _
                    ButtonShowOfflineWarningConflicts.CheckedChanged, ButtonShowInfoConflicts.CheckedChanged
        ' The buttons' checked state can change while fields are being set up, and those changes
        ' must not reapply visibility.
        If IgnoreChanges Then Exit Sub
        ApplyConflictVisibility()
    End Sub

    Private Sub cboSelectedRowFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSelectedRowFilter.SelectedIndexChanged
        ' Skips the change made when the constructor selects the first filter.
        If IgnoreChanges Then Exit Sub
        ApplyRowFilter()
    End Sub

    ''' <summary>
    ''' Choosing a conflict shows its hour.
    ''' </summary>
    Private Sub gcConflicts_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gcConflicts.CurrentRowChanged
        Dim ctag As ConflictRowTag = Nothing
        If gcConflicts.CurrentRow IsNot Nothing Then ctag = TryCast(gcConflicts.CurrentRow.Tag, ConflictRowTag)
        ' An hour hidden by the row filter is not shown, and the current row stays where it is.
        If ctag Is Nothing OrElse ctag.HourRow Is Nothing OrElse Not ctag.HourRow.Visible Then Exit Sub
        ctag.HourRow.BringIntoView()
        gcHours.CurrentRow = ctag.HourRow
    End Sub

    ''' <summary>
    ''' The tooltip is set on the whole grid control; it holds only the conflict texts of checked
    ''' severities, and a cell without a tag clears it.
    ''' </summary>
    Private Sub DataCell_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Dim cell As Xceed.Grid.Cell = TryCast(sender, Xceed.Grid.Cell)
        Dim tag As CellTag = Nothing
        If cell IsNot Nothing Then tag = TryCast(cell.Tag, CellTag)
        If tag Is Nothing Then
            ToolTipForGrid.SetToolTip(gcHours, "")
        Else
            ToolTipForGrid.SetToolTip(gcHours, tag.GetToolTip(IsSeverityShown(ConflictSeverity.Serious), ShowOnlineWarningConflicts, _
                                                              ShowOfflineWarningConflicts, IsSeverityShown(ConflictSeverity.Info)))
        End If
    End Sub

    ''' <summary>
    ''' Clearing on leave stops a cell's tooltip from staying over other cells.
    ''' </summary>
    Private Sub DataCell_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ToolTipForGrid.SetToolTip(gcHours, "")
    End Sub

#End Region

End Class

End Namespace
