' Shows one hour of data for the visible relevant PIDs in a three-column grid (parameter, value,
' monitor code), so the user can edit the values and monitor codes. Setup must run before the form
' is shown. It rebuilds the columns, hooks the cell events, fills the rows from the caller's
' unsaved edits, and adds bold merged separator rows between ORIS, unit/stack/pipe and fuel
' groups. Change tracking is turned on only at the end of Setup. Edits are copied to every row
' that shows the same PID and are collected in a fresh dictionary that callers read through
' GetChanges. The merged separator cells are drawn over the grid on each Paint.
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan


Namespace Lantarel.Breeze.UI.Editors.HourlyData

Friend Class HourEditor

#Region "Fields"

    Private ReadOnly cCellBackColorReadOnly As System.Drawing.Color = System.Drawing.SystemColors.Control
    ''' <summary>
    ''' Text color that SetCellColors gives to edited cells, together with the bold font.
    ''' </summary>
    Private ReadOnly cEditedTextColor As System.Drawing.Color = CommonColors.Color_Edited
    ''' <summary>
    ''' Back and fore colors handed to each MergedDataCell that AddSeparatorRow builds.
    ''' </summary>
    Private ReadOnly cSeparatorRowBackColor As System.Drawing.Color = System.Drawing.SystemColors.InactiveCaption
    Private ReadOnly cSeparatorRowForeColor As System.Drawing.Color = System.Drawing.SystemColors.InactiveCaptionText

    ''' <summary>
    ''' Shared by separator rows and edited cells. Each Setup disposes the previous font and creates
    ''' a new one.
    ''' </summary>
    Private mBoldFontForDataCells As Font
    ''' <summary>
    ''' Starts True so that ValueChanged events raised while the grid is being filled are not
    ''' recorded. Setup sets it to False at the end, and DataCell_ValueChanged sets it to True again
    ''' while it copies a value to other rows.
    ''' </summary>
    Private mIgnoreChanges As Boolean = True
    ''' <summary>
    ''' Stays Nothing when Setup added no separator rows, and gcData_Paint checks for that.
    ''' </summary>
    Private mMergedCells() As MergedDataCell
    Private mDI As DIWrapper
    Private mMonPlan As MonitoringPlan
    Private mFirstDateInQuarter As Date
    Private mRelevantPIDs As RelevantPIDDictionary
    Private mCancelled As Boolean
    ''' <summary>
    ''' Replaced on every Setup, so it holds only edits made in this session, not the unsavedEdits
    ''' passed in.
    ''' </summary>
    Private mChanges As UnsavedEditDictionary

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Set Up Form"


    ''' <summary>
    ''' Stored in the Tag of every grid cell. The PID lets an edit find the other cells that show
    ''' the same PID. IsValueColumn and IsMCColumn choose which kind of edit is recorded. Only
    ''' parameter cells get ToolTipText.
    ''' </summary>
    Private Class CellTag
        Public PID As Integer
        Public ExpectedDataType As Type
        Public IsValueColumn As Boolean
        Public IsMCColumn As Boolean
        Public ToolTipText As String
    End Class


    ''' <summary>
    ''' Only affectedTStamps(0) is used to read values, so the array must hold at least one element.
    ''' The method can be called again on the same form, because the grid is cleared and rebuilt.
    ''' </summary>
    Public Sub Setup(ByVal di As DIWrapper, ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rpdict As RelevantPIDDictionary, ByVal unsavedEdits As UnsavedEditDictionary, ByVal affectedTStamps() As Date, ByVal description As String)
        Me.mIgnoreChanges = True
        Me.mCancelled = False
        mChanges = New UnsavedEditDictionary(di, False)

        Me.mDI = di
        Me.mMonPlan = mp
        Me.mFirstDateInQuarter = firstDateInQuarter
        Me.mRelevantPIDs = rpdict
        Me.lblDescription.Text = description

        ' Clearing first keeps repeated Setup calls from adding duplicate columns and rows.
        Me.gcData.Clear()
        Me.gcData.AllowCellNavigation = True
        Me.gcData.Trimming = StringTrimming.EllipsisCharacter
        Me.gcData.ScrollBars = Xceed.Grid.GridScrollBars.None

        ' Releases the font from a previous Setup before replacing it.
        If Me.mBoldFontForDataCells IsNot Nothing Then Me.mBoldFontForDataCells.Dispose()
        Me.mBoldFontForDataCells = New Font(DefaultFont, FontStyle.Bold)

        'grid's column manager row
        Dim columnManagerRow As New Xceed.Grid.ColumnManagerRow
        columnManagerRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        columnManagerRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        Me.gcData.FixedHeaderRows.Add(columnManagerRow)

        'grid's param column
        Const cParamColWidth As Integer = 200
        ' Read-only. Its width is refitted to the content once all rows are added.
        Dim c0 As New Xceed.Grid.Column("Parameter")
        c0.ReadOnly = True
        c0.WordWrap = True
        c0.Width = cParamColWidth
        c0.CellViewerManager = New CustomTextViewer
        Me.gcData.Columns.Add(c0)

        'grid's Value column
        Const cValueColWidth As Integer = 80
        ' Editable as a column, but AddRow makes the Value cell read-only in rows whose PID is not
        ' a DB data IO PID.
        Dim c1 As New Xceed.Grid.Column("Value")
        c1.ReadOnly = False
        c1.WordWrap = True
        c1.Width = cValueColWidth
        c1.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
        Me.gcData.Columns.Add(c1)

        'align the header of the Value column
        Dim headerCell As Xceed.Grid.Cell = columnManagerRow.Cells(c1.Index)
        ' Cells(c1.Index) is used because the header row's cells follow the order in which columns
        ' were added.
        headerCell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

        'grid's MC column
        Dim mcCodeGcb As MonitorCodeGridComboBox = MonitorCodeGridComboBox.CreateNewInstance(Me.mDI)
        Const cMCColWidth As Integer = 80
        Dim c2 As New Xceed.Grid.Column("MC")
        c2.ReadOnly = False
        c2.WordWrap = True
        c2.Width = cMCColWidth
        c2.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
        Me.gcData.Columns.Add(c2)

        'set the header text of the MC column
        headerCell = columnManagerRow.Cells(c2.Index)
        ' The header text differs from the column's field name "MC". DataCell_ValueChanged looks
        ' cells up by that field name.
        headerCell.Value = "Monitor Code"
        headerCell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        c2.CellEditor = mcCodeGcb

        'hook up the event handlers for the data cells
        For Each dc As Xceed.Grid.Cell In Me.gcData.DataRowTemplate.Cells
            ' The handlers are attached to the row template's cells so that the rows later created
            ' by DataRows.AddNew carry them.
            AddHandler dc.MouseEnter, AddressOf Me.DataCell_MouseEnter
            AddHandler dc.MouseLeave, AddressOf Me.DataCell_MouseLeave
            AddHandler dc.ValueChanging, AddressOf Me.DataCell_ValueChanging
            AddHandler dc.ValueChanged, AddressOf Me.DataCell_ValueChanged
            AddHandler dc.LeavingEdit, AddressOf Me.DataCell_LeavingEdit
        Next

        'populate the grid
        Dim prevORIS As Integer = Nothing
        ' A separator is added whenever the ORIS or the unit/stack/pipe ID changes, and for fuel
        ' records also when the fuel type changes. For sorted RPs with (ORIS 100, "1"), (100,
        ' "1"), (100, "2"), separators go before the first and the third. VB compares a Nothing
        ' string as equal to "", so an empty ID with ORIS 0 gets no separator for the first
        ' record. The fuel type is remembered for every record, not only for fuel records.
        Dim prevUSPPCID As String = Nothing
        Dim prevFuelType As String = Nothing
        Dim mergedHdrCells As New ArrayList
        For Each rp As RelevantPID In mRelevantPIDs.GetSortedArrayOfVisibleRPs()
            Dim addSeparatorRow As Boolean = False
            Dim configRec As BreezeHourlyConfigRecord = CType(rp.ValueColumn.Tag, ColumnTag).ConfigRec
            If configRec.ORIS <> prevORIS OrElse prevUSPPCID <> configRec.UnitStackPipeID OrElse (configRec.IsFuelRecord() AndAlso prevFuelType <> configRec.FuelType) Then
                addSeparatorRow = True
                prevORIS = configRec.ORIS
                prevUSPPCID = configRec.UnitStackPipeID
                prevFuelType = configRec.FuelType
            End If
            If addSeparatorRow Then Me.AddSeparatorRow(rp, mergedHdrCells)

            ' Top-level rows are their own visible RP and also pull in their underlying PIDs.
            AddRow(rp, rp, unsavedEdits, affectedTStamps(0), True)
        Next

        'convert mergedHdrCells to an array of MergedDataCell
        mMergedCells = Nothing
        ' Converts the list to a typed array for gcData_Paint, and leaves it Nothing when the list
        ' is empty.
        If mergedHdrCells.Count > 0 Then
            ReDim mMergedCells(mergedHdrCells.Count - 1)
            For i As Integer = 0 To mergedHdrCells.Count - 1
                mMergedCells(i) = CType(mergedHdrCells(i), MergedDataCell)
            Next
        End If

        'OK, we're done populating the grid, so now resize the column that is flagged as AutoSize to be as wide as needed
        c0.Width = c0.GetFittedWidth()

        'all done!
        Me.mIgnoreChanges = False
    End Sub


    ''' <summary>
    ''' Adds an empty read-only bold row and records a MergedDataCell that spans every column of
    ''' that row. The merged cell shows a label built from the RP's unit/stack/pipe ID and fuel
    ''' type.
    ''' </summary>
    Private Sub AddSeparatorRow(ByVal rp As RelevantPID, ByVal separatorRows As ArrayList)
        Dim separatorRow As Xceed.Grid.DataRow = Me.gcData.DataRows.AddNew()
        separatorRow.EndEdit()
        separatorRow.Font = mBoldFontForDataCells
        For Each c As Xceed.Grid.DataCell In separatorRow.Cells
            c.ReadOnly = True
        Next

        Dim configRec As BreezeHourlyConfigRecord = CType(rp.ValueColumn.Tag, ColumnTag).ConfigRec
        Dim usppcid As String = configRec.UnitStackPipeID
        Dim msg As String
        ' The checks run in order, and the first match picks the prefix. An ID accepted by none of
        ' them raises warning BUIHR-0025 and is shown bare.
        If Not IsStackOrPipeID(usppcid) Then
            msg = "Unit {0}"
        ElseIf IsMultipleStackID(usppcid) Then
            msg = "Multiple Stack {0}"
        ElseIf IsCommonStackID(usppcid) Then
            msg = "Common Stack {0}"
        ElseIf IsCommonPipeID(usppcid) Then
            msg = "Common Pipe {0}"
        ElseIf IsMultiplePipeID(usppcid) Then
            msg = "Multiple Pipe {0}"
        Else
            RaiseMessage(SeverityLevel.Warning, "BUIHR-0025", String.Format("Illegal unit/stack/pipe ID '{0}'.", usppcid))
            msg = "{0}"
        End If
        ' For example, an ID X accepted by IsCommonStackID becomes "Common Stack X".
        msg = String.Format(msg, usppcid)
        ' The parameter group picks a Gas or Oil suffix. Any other group raises BUIHR-0027 and
        ' replaces the whole label with the bare ID, which drops the prefix.
        If Not IsStringNZ(configRec.FuelType) Then
            Select Case configRec.ParameterGroup
                Case BreezeHourlyParameterGroupEnum.FuelFlowRate
                    msg &= " - Gas " & configRec.FuelType
                Case BreezeHourlyParameterGroupEnum.HeatInputOil
                    msg &= " - Oil " & configRec.FuelType
                Case Else
                    RaiseMessage(SeverityLevel.Warning, "BUIHR-0027", String.Format("Illegal fuel type '{0}'.", configRec.FuelType))
                    msg = usppcid
            End Select
        End If

        ' Starts at cell 0 and spans gcData.Columns.Count columns and one row.
        Dim mergedHdrCell As New MergedDataCell(CType(separatorRow.Cells(0), Xceed.Grid.DataCell), Me.gcData.Columns.Count, 1, msg, cSeparatorRowBackColor, cSeparatorRowForeColor)
        separatorRows.Add(mergedHdrCell)
    End Sub


    ''' <summary>
    ''' visibleRP is the main-grid RP that this row is listed under, and it equals rp for top-level
    ''' rows. Underlying rows are added with alsoAddUnderlyingPIDs False, so the recursion goes only
    ''' one level deep.
    ''' </summary>
    Private Sub AddRow(ByVal rp As RelevantPID, ByVal visibleRP As RelevantPID, ByVal unsavedEdits As UnsavedEditDictionary, ByVal firstTStamp As System.DateTime, ByVal alsoAddUnderlyingPIDs As Boolean)
        'get the V and MC values for the relevant PID
        Dim vStr As String = Nothing
        Dim mcEnum As MCFunctions.MCEnum
        Dim vIsEditedValue As Boolean
        Dim mcIsEditedMC As Boolean
        ' Fills the value and MC for this PID at firstTStamp from the caller's edits. The two
        ' flags say whether each was edited.
        unsavedEdits.GetVMC(rp.PID, firstTStamp, vStr, mcEnum, vIsEditedValue, mcIsEditedMC)

        'add a row to the grid for this relevant PID
        Dim r As Xceed.Grid.DataRow = Me.gcData.DataRows.AddNew()

        'set the name & tooltip for the relevant PID's row
        Dim paramName As String = "  " 'two spaces to visually distinguish approximations and subgroup totals and averages from regular parameters
        ' Top-level names get two leading spaces and underlying names get seven, so underlying
        ' rows appear indented.
        If Not alsoAddUnderlyingPIDs Then paramName = "     " & paramName
        If rp.IsVisibleInMainGrid Then
            Dim configRec As BreezeHourlyConfigRecord = CType(rp.ValueColumn.Tag, ColumnTag).ConfigRec
            paramName &= configRec.UserFriendlyItemName
        Else
            ' A unit-name prefix is added only when the underlying PID's unit differs from the
            ' visible RP's unit and is not 0 (Nothing for an Integer).
            Dim unitID As Integer = GetPIDPart(rp.PID, PIDPartEnum.UnitID)
            Dim visibleUnitID As Integer = GetPIDPart(visibleRP.PID, PIDPartEnum.UnitID)
            If unitID <> visibleUnitID AndAlso unitID <> Nothing Then
                paramName &= mDI.Utils_GetUnitName(unitID) & ": "
            End If
            paramName &= rp.Name
        End If
        r.Cells(0).Value = paramName
        SetParamCellColorsAndTooltip(r.Cells(0), rp, visibleRP)

        'get the expected data type of the Value & MC cells of this relevant PID
        Dim expectedValueDataType As Type = Nothing
        If rp.ValueColumn IsNot Nothing Then
            expectedValueDataType = rp.ValueColumn.DataType
        End If

        'set the Value cell's value, editability, tag & colors
        Dim valCell As Xceed.Grid.Cell = r.Cells(1)
        valCell.Value = vStr
        ' Only DB data IO PIDs are editable. Process-code PIDs shown in the main grid reuse that
        ' grid's cell editor.
        If Not rp.IsDBDataIOPID Then
            valCell.ReadOnly = True
        ElseIf rp.IsVisibleInMainGrid AndAlso rp.ValueColumn.CellEditorManager IsNot Nothing AndAlso rp.IsProcessCodePID Then
            valCell.CellEditorManager = rp.ValueColumn.CellEditorManager
        End If
        Dim valCellTag As New CellTag
        valCellTag.PID = rp.PID
        valCellTag.IsValueColumn = True
        valCellTag.ExpectedDataType = expectedValueDataType
        valCell.Tag = valCellTag
        valCell = Nothing
        SetCellColors(r.Cells(1), vIsEditedValue)

        'set the MC cell's value, editability, tag & colors
        Dim mcCell As Xceed.Grid.Cell = r.Cells(2)
        ' DB data IO PIDs get an editable MC, unless IgnoreMC is set, which leaves the cell blank
        ' and read-only. Other PIDs get a read-only MC that is filled only when they have an MC
        ' column. The code is stored as the enum's integer text.
        If rp.IsDBDataIOPID Then
            If rp.IgnoreMC Then
                mcCell.ReadOnly = True
            Else
                mcCell.Value = CStr(CInt(mcEnum))
            End If
        Else
            mcCell.ReadOnly = True
            If rp.MCColumn IsNot Nothing Then
                mcCell.Value = CStr(CInt(mcEnum))
            End If
        End If
        Dim mcCellTag As New CellTag
        mcCellTag.PID = rp.PID
        mcCellTag.IsMCColumn = True
        ' The MC tag carries the Value column's data type.
        mcCellTag.ExpectedDataType = expectedValueDataType
        mcCell.Tag = mcCellTag
        mcCell = Nothing
        SetCellColors(r.Cells(2), mcIsEditedMC)

        'commit the changes to the new row
        r.EndEdit()

        'add the underlying PIDs
        If alsoAddUnderlyingPIDs Then
            'look for Underlying PIDs
            If rp.UnderlyingDBDataIOPIDs IsNot Nothing Then
                ' Underlying DB data IO PIDs are shown only when they are among the relevant PIDs.
                For Each uPID As Integer In rp.UnderlyingDBDataIOPIDs
                    If mRelevantPIDs.Contains(uPID) Then
                        AddRow(mRelevantPIDs.Item(uPID), rp, unsavedEdits, firstTStamp, False)
                    End If
                Next
            End If

            'look for Underlying CPIDs
            If rp.UnderlyingConstantPIDs IsNot Nothing Then
                For Each uPID As Integer In rp.UnderlyingConstantPIDs
                    Dim isUnique As Boolean = False
                    Dim rpOrNothing As RelevantPID = mRelevantPIDs.ItemOrNothing(uPID)
                    If rpOrNothing Is Nothing Then
                        ' A constant PID that is not among the relevant PIDs gets a RelevantPID
                        ' built for this row only.
                        rpOrNothing = New RelevantPID(Me.mDI, uPID, Nothing, Nothing)
                        isUnique = True
                    Else
                        isUnique = True
                    End If
                    If isUnique Then
                        AddRow(rpOrNothing, rp, unsavedEdits, firstTStamp, False)
                    End If
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' The tooltip reads "item name", a line break, then "[PID] name", and the item-name line
    ''' appears only when the RP has a Value column. The back color comes from the visible RP's
    ''' column, so underlying rows match the row they are listed under.
    ''' </summary>
    Private Sub SetParamCellColorsAndTooltip(ByVal cell As Xceed.Grid.Cell, ByVal rp As RelevantPID, ByVal visibleRP As RelevantPID)
        'use the cell's tag to store its PID and tooltip text
        Dim tt As New CellTag
        tt.PID = rp.PID

        If rp.ValueColumn IsNot Nothing Then
            tt.ToolTipText = (CType(rp.ValueColumn.Tag, ColumnTag).ConfigRec.ItemName & vbCrLf)
        End If
        tt.ToolTipText &= "[" & PIDToStr(rp.PID) & "] " & rp.Name
        cell.Tag = tt

        'set the cell's colors to those of its visible RP's Value cell
        If visibleRP.ValueColumn IsNot Nothing Then
            cell.BackColor = visibleRP.ValueColumn.BackColor
        End If
    End Sub


    ''' <summary>
    ''' Only ever sets colors and never restores them, so a cell stays highlighted once it has been
    ''' marked edited.
    ''' </summary>
    Private Sub SetCellColors(ByVal cell As Xceed.Grid.Cell, ByVal hasChanged As Boolean)
        If cell.ReadOnly Then
            cell.BackColor = Me.cCellBackColorReadOnly
        End If

        If hasChanged Then
            cell.ForeColor = Me.cEditedTextColor
            cell.Font = mBoldFontForDataCells
        End If
    End Sub


    ''' <summary>
    ''' Setting DialogResult closes a modal form, and Cancelled stays False.
    ''' </summary>
    Private Sub buttonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancel.Click
        Me.mCancelled = True
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return Me.mCancelled
        End Get
    End Property


    ''' <summary>
    ''' Returns the same instance until the next Setup.
    ''' </summary>
    Public Function GetChanges() As UnsavedEditDictionary
        Return mChanges
    End Function

    ''' <summary>
    ''' Only parameter cells carry tooltip text, so hovering over a Value or MC cell leaves the
    ''' tooltip as it was. Any error clears it.
    ''' </summary>
    Private Sub DataCell_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim dc As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
            If dc.Tag Is Nothing Then Exit Sub
            Dim ct As CellTag = CType(dc.Tag, CellTag)
            If ct.ToolTipText IsNot Nothing Then ToolTipForGrid.SetToolTip(gcData, ct.ToolTipText)
        Catch ex As Exception
            'Don't care.
            ToolTipForGrid.SetToolTip(gcData, "")
        End Try
    End Sub


    Private Sub DataCell_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ToolTipForGrid.SetToolTip(gcData, "")
    End Sub


    Private Sub DataCell_ValueChanging(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        'do nothing
    End Sub


    ''' <summary>
    ''' Records the edit under the PID with the fixed date #1/1/1900#. It then copies the value into
    ''' the same column of every other row tagged with that PID, with events suppressed so the
    ''' copies are not recorded a second time. For example, when PID 42 appears both as its own row
    ''' and under another row, editing either one updates and highlights both.
    ''' </summary>
    Private Sub DataCell_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.mIgnoreChanges Then Exit Sub

        'remember the changed value
        Dim dc As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
        If dc.Tag Is Nothing Then Exit Sub
        Dim ct As CellTag = CType(dc.Tag, CellTag)
        Me.SetCellColors(dc, True)
        If ct.IsValueColumn Then
            Me.mChanges.AddEditedValue(ct.PID, #1/1/1900#, Convert.ToString(dc.Value))
        ElseIf ct.IsMCColumn Then
            Me.mChanges.AddEditedMC(ct.PID, #1/1/1900#, CType(dc.Value, MCFunctions.MCEnum))
        End If

        'update all occurrences of this PID in the other rows of this column
        Dim fn As String = dc.ParentColumn.FieldName
        Me.mIgnoreChanges = True
        For Each r As Xceed.Grid.DataRow In Me.gcData.DataRows
            If r IsNot dc.ParentRow Then
                Dim dc2 As Xceed.Grid.DataCell = CType(r.Cells(fn), Xceed.Grid.DataCell)
                If dc2.Tag IsNot Nothing AndAlso CType(dc2.Tag, CellTag).PID = ct.PID Then
                    dc2.Value = dc.Value
                    SetCellColors(dc2, True)
                End If
            End If
        Next
        Me.mIgnoreChanges = False
    End Sub


    ''' <summary>
    ''' When the editor returns a type that differs from the type the cell currently holds, the text
    ''' of the new value is stored instead, so a Decimal 13 entered over a String cell is stored as
    ''' "13". Empty cells are left unconverted.
    ''' </summary>
    Private Sub DataCell_LeavingEdit(ByVal sender As Object, ByVal e As Xceed.Grid.LeavingEditEventArgs)
        'convert the value that's being entered to string
        Dim dc As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If dc IsNot Nothing AndAlso dc.Value IsNot Nothing AndAlso e.NewValue IsNot Nothing AndAlso dc.Value.GetType IsNot e.NewValue.GetType Then
            e.NewValue = e.NewValue.ToString
        End If
    End Sub


    ''' <summary>
    ''' The merged rectangles are recomputed on every paint so they follow the rows' current
    ''' positions, then drawn over the grid.
    ''' </summary>
    Private Sub gcData_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles gcData.Paint
        If mMergedCells IsNot Nothing Then
            For Each mergedCell As MergedDataCell In mMergedCells
                mergedCell.CalculateRectangles()
                mergedCell.Paint(e)
            Next
        End If
    End Sub

#End Region
End Class 'HourEditor

End Namespace 'Lantarel.Breeze.UI.Editors.HourlyData
