' Builds the column layouts of the RATA control's two Xceed grids: an AETB grid of
' qualified-individual, AETB and provider contact fields, and a run grid of RATA run values that
' can nest a flow detail grid per run and a traverse detail grid per flow row. Both setup routines
' clear their grid's editor and viewer mappings and contents before adding a header row and
' columns, so they can run again for each new selection. Input columns take their editability from
' the shared mblnReadOnly field and share the class's date, time, probe-type and pressure-measure
' editors, while computed columns are forced read-only and grayed. Row and cell events are wired
' through each grid's data row templates to the class's handlers. Helper methods resolve the
' monitoring system for the current test, map a claim code to a caption, and add or drop the
' FlowRATARunData child of every run in a summary.
Imports Lantarel.Breeze.XmlQACert


#Region " Imports "


#End Region

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl

#Region " Private Variables "

#End Region

#Region " Constants "

    'Constants for non-xceed grid column names

    'Constant for flow RATA Run data to be shown in first level child grid

    'Constant for Traverse flow data to be shown in child of child grid of flow RATA run data grid

    'AETB Constants

    'Format Constants

#End Region

#Region " Form Load "

#End Region

#Region " Exposed Events "

#End Region

#Region " Exposed Properties/Methods "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Rebuilds the AETB grid with one header row and nine columns, three for the QI, three for the
    ''' AETB, the exam date and two for the provider, then hooks cell handlers on the row template.
    ''' </summary>
    Private Sub InitializeAETBColumns()

        'Remove anything that exists in the grid from pervious selection.
        Me.xgcAETB.CellEditorManagerMapping.Clear()
        Me.xgcAETB.CellViewerManagerMapping.Clear()
        Me.xgcAETB.Clear()

        Me.xgcAETB.AllowCellNavigation = True
        Me.xgcAETB.SelectionMode = SelectionMode.One
        Me.xgcAETB.Trimming = StringTrimming.EllipsisCharacter
        ' With no scroll bars, anything beyond the control's visible area cannot be reached by
        ' scrolling, so the column widths below must fit the control.
        Me.xgcAETB.ScrollBars = Xceed.Grid.GridScrollBars.None

        'Setup Column Headers
        Dim cmrColumns As New Xceed.Grid.ColumnManagerRow()
        With cmrColumns
            .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
            .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
            ' The header row is added before any column exists; each caption is then written to
            ' cmrColumns.Cells at the new column's index, which depends on the header row gaining
            ' a cell whenever a column is added to the grid.
            Me.xgcAETB.FixedHeaderRows.Add(cmrColumns)
        End With

        'Add the Columns to the data grid here.
        Dim gcolNew As Xceed.Grid.Column

        'QI Last Name
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_QI_LASTNAME, GetType(String))
        gcolNew.Width = 120
        Me.xgcAETB.Columns.Add(gcolNew)
        ' Index is read only after Columns.Add, once the column has a position; the first column
        ' added gets index 0, so "QI Last Name" lands in header cell 0.
        cmrColumns.Cells(gcolNew.Index).Value = "QI Last Name"
        'QI First Name
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_QI_FIRSTNAME, GetType(String))
        gcolNew.Width = 120
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "QI First Name"
        'QI Middle Initial
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_QI_MINITIAL, GetType(String))
        ' Thirty pixels is enough for the single-character initial but not for a longer value,
        ' which the ellipsis trimming set above will cut off.
        gcolNew.Width = 30
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "QI MI"

        'AETB Name
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_AETB_NAME, GetType(String))
        gcolNew.Width = 120
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "AETB Name"
        'AETB Phone
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_AETB_PHONE, GetType(String))
        gcolNew.Width = 120
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "AETB Phone"
        'AETB Email
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_AETB_EMAIL, GetType(String))
        gcolNew.Width = 120
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "AETB E-Mail"

        'Exam Date
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_QI_EXAMDATE, GetType(Date))
        gcolNew.Width = 65
        ' The exam date shares mdateEditor and MCONST_DATEFORMAT with the probe date column of the
        ' traverse grid, so both dates are edited and shown in the same way.
        gcolNew.CellEditorManager = mdateEditor
        gcolNew.FormatSpecifier = MCONST_DATEFORMAT
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "QI Exam Date"

        'PROVIDER NAME
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_PROV_NAME, GetType(String))
        ' The provider columns are 65 wide against 120 for the AETB contact fields, so longer
        ' provider names and addresses are shown with a trailing ellipsis.
        gcolNew.Width = 65
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Provider Name"

        'PROVIDER Email
        gcolNew = New Xceed.Grid.Column(MCONST_AETBCOL_PROV_EMAIL, GetType(String))
        gcolNew.Width = 65
        Me.xgcAETB.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Provider E-Mail"

        'Adding Handlers to the Cell events that are happening on this grid
        For Each c As Xceed.Grid.Cell In Me.xgcAETB.DataRowTemplate.Cells
            AddHandler c.ValueChanging, AddressOf AETBCell_ValueChanging
            AddHandler c.ValueChanged, AddressOf AETBCell_ValueChanged
        Next
    End Sub

    ''' <summary>
    ''' Sets the system data object for the currently selected UST.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSystemData()
        ' Starts as Nothing so that a missing test or plan falls through to the Else branch below.
        Dim uspStackPipe As XmlMonPlan.IUnitStackPipe = Nothing

        If mtsdTestData IsNot Nothing AndAlso mmpMonPlan IsNot Nothing Then
            ' The lookup is two-step: first the stack pipe whose ID matches the test's USPID,
            ' then, inside that stack pipe, the monitoring system with the test's
            ' MonitoringSystemID.
            uspStackPipe = mmpMonPlan.FindUnitStackPipe_(mtsdTestData.USPID)
        End If

        ' mmsdSystem is reassigned on every path, so a system from an earlier selection is never
        ' left behind; when the test data, the plan or the stack pipe is missing it becomes
        ' Nothing and later code must allow for that.
        If uspStackPipe IsNot Nothing Then
            mmsdSystem = uspStackPipe.FindMonSystem_(mtsdTestData.MonitoringSystemID)
        Else
            mmsdSystem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the run grid with ten run columns; with the default usesFlowData of False the grid
    ''' stays flat, while True adds a flow detail grid of twelve columns under each run and a
    ''' traverse detail grid of fifteen columns under each flow row.
    ''' </summary>
    Private Sub SetupGridColumns(Optional ByVal usesFlowData As Boolean = False)

        'Remove anything that exists in the grid from pervious selection.
        Me.xceedRunGrid.CellEditorManagerMapping.Clear()
        Me.xceedRunGrid.CellViewerManagerMapping.Clear()
        Me.xceedRunGrid.Clear()

        Me.xceedRunGrid.AllowCellNavigation = True
        Me.xceedRunGrid.SelectionMode = SelectionMode.One
        Me.xceedRunGrid.Trimming = StringTrimming.EllipsisCharacter
        Me.xceedRunGrid.ScrollBars = Xceed.Grid.GridScrollBars.None

        'Setup Column Headers
        '---------------------
        Dim cmrColumns As New Xceed.Grid.ColumnManagerRow()
        With cmrColumns
            .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
            .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
            Me.xceedRunGrid.FixedHeaderRows.Add(cmrColumns)
        End With

        'Add the Columns to the data grid here.
        '---------------------------------------
        Dim gcolNew As Xceed.Grid.Column

        'RUN: Added as the first column.
        'Since we're adding it first it's index will be 0.
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_RUNNUMBER, GetType(Int32))
        gcolNew.ReadOnly = True
        gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
        gcolNew.Width = 50
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Run"

        'BEGIN DATE
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_BEGINDATE, GetType(Date))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 80
        gcolNew.FormatSpecifier = MCONST_DATEFORMAT
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Begin Date"

        'BEGIN TIME
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_BEGINTIME, GetType(DateTime))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 75
        gcolNew.CellEditorManager = mTimeEditor
        gcolNew.FormatSpecifier = MCONST_TIMEFORMAT
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Begin Time"

        'End DATE
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_ENDDATE, GetType(Date))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 80
        gcolNew.FormatSpecifier = MCONST_DATEFORMAT
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "End Date"

        'End Time
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_ENDTIME, GetType(DateTime))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 75
        gcolNew.CellEditorManager = mTimeEditor
        gcolNew.FormatSpecifier = MCONST_TIMEFORMAT
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "End Time"

        'CEM VALUE:
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_CEMVALUE, GetType(Decimal))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 100
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "CEM Value"

        'REF Value:
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_REFVALUE, GetType(Decimal))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 100
        Me.xceedRunGrid.Columns.Add(gcolNew)
        ' The reference value column is captioned "RATA Value", so the header does not match its
        ' constant's name.
        cmrColumns.Cells(gcolNew.Index).Value = "RATA Value"

        'ERROR:
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_VALUEDIFF, GetType(Decimal))
        ' Error Value is forced read-only and grayed whatever mblnReadOnly holds, so it can only
        ' be filled by code and never typed in.
        gcolNew.ReadOnly = True
        gcolNew.Width = 100
        gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Error Value"

        'UNIT LOAD:
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_LOAD, GetType(Decimal))
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 75
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Unit Load"

        'STATUS:
        gcolNew = New Xceed.Grid.Column(MCONST_RATARUNCOL_STATUS, GetType(Boolean))
        ' Run Used is a Boolean column that, unlike Run and Error Value, follows mblnReadOnly, so
        ' the user can toggle whether a run counts.
        gcolNew.ReadOnly = mblnReadOnly
        gcolNew.Width = 60
        Me.xceedRunGrid.Columns.Add(gcolNew)
        cmrColumns.Cells(gcolNew.Index).Value = "Run Used"

        'Adjust all header rows heights.
        cmrColumns.Height = cmrColumns.GetFittedHeight(Xceed.Grid.AutoHeightMode.WrapText)

        'Attach ROW events to proper handlers
        Dim drWork As Xceed.Grid.DataRow = Me.xceedRunGrid.DataRowTemplate
        ' These handlers sit on the template, so every run row passes through RataRowEndingEdit
        ' when an edit is being committed and RataRowEditEnded once it has finished.
        AddHandler drWork.EndingEdit, AddressOf RataRowEndingEdit
        AddHandler drWork.EditEnded, AddressOf RataRowEditEnded

        'Now if this is flow data we need to add a child grid with the flow data in it.
        If usesFlowData Then

            ' intFlowPos takes the index returned by each Columns.Add and is reused for both
            ' detail grids, so each caption has to be written straight after its own column is
            ' added.
            Dim intFlowPos As Int32 = 0

            'Adding the first child grid for the Flow data
            Dim cmrFlowColumns As New Xceed.Grid.ColumnManagerRow()
            With cmrFlowColumns
                .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
                .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
            End With
            Dim dgdFlowGrid As New Xceed.Grid.DetailGrid
            ' As in the main grid, the header row is added before any column so that its cells
            ' follow the columns added later.
            dgdFlowGrid.HeaderRows.Add(cmrFlowColumns)
            'Add The columns to the first child grid level

            'Traverse Count
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_TRAVCOUNT, GetType(Int32))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            gcolNew.Width = 80
            ' ControlChars.CrLf splits detail captions over two lines, keeping the 50 to 80 pixel
            ' columns narrow.
            cmrFlowColumns.Cells(intFlowPos).Value = "Traverse" & ControlChars.CrLf & "Points"

            'Barometric Pressure
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_BAR, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Barometric" & ControlChars.CrLf & "Pressure"

            'Static Pressure
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_STATIC, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.Width = 60
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Static" & ControlChars.CrLf & "Pressure"

            'O2%
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_O2, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.Width = 50
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "O2 %"

            'CO2%
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_CO2, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.Width = 50
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "CO2 %"

            'H2O%
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_H2O, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.Width = 75
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Moisture %"

            'DRYMOL
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_DRYMOL, GetType(Decimal))
            ' From here on the flow columns are computed: traverse count, pressures, O2, CO2 and
            ' moisture are the six inputs, while both molecular weights, both velocities, the WAF
            ' and the flow are read-only and grayed.
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Dry Molecular" & ControlChars.CrLf & "Weight"

            'WETMOL
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_WETMOL, GetType(Decimal))
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Wet Molecular" & ControlChars.CrLf & "Weight"

            'VELOCITY WAF
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_VELNOWAF, GetType(Decimal))
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Avg Stack" & ControlChars.CrLf & "Velocity"

            'VELOCITY WITHOUT WAF
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_VELWITHWAF, GetType(Decimal))
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Avg Velocity" & ControlChars.CrLf & "w/o WAF"

            'Calculated WAF
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_CALWAF, GetType(Decimal))
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Calculated" & ControlChars.CrLf & "WAF"

            'Flow Rate SCFM
            gcolNew = New Xceed.Grid.Column(MCONST_FLOWRUNCOL_FLOW, GetType(Decimal))
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            gcolNew.Width = 80
            intFlowPos = dgdFlowGrid.Columns.Add(gcolNew)
            cmrFlowColumns.Cells(intFlowPos).Value = "Avg Stack" & ControlChars.CrLf & "Flow"

            'Add the details grid to the run grid.
            Dim intDetailPos As Integer = 0
            ' Add returns the template's position, which is used on the next line to fetch the
            ' template back from the collection so that the handlers are attached to the template
            ' the run grid holds.
            intDetailPos = Me.xceedRunGrid.DetailGridTemplates.Add(dgdFlowGrid)

            'Attach ROW events to proper handlers
            Dim drFlowWork As Xceed.Grid.DataRow = Me.xceedRunGrid.DetailGridTemplates(intDetailPos).DataRowTemplate
            ' Flow rows get their own pair of handlers, so edits there go through
            ' FlowRowEndingEdit and FlowRowEditEnded rather than the run row handlers.
            AddHandler drFlowWork.EndingEdit, AddressOf FlowRowEndingEdit
            AddHandler drFlowWork.EditEnded, AddressOf FlowRowEditEnded


            'Set up traverse data grid.
            '----------------------------
            'Adding the second child level grid for the traverse data
            Dim cmrTraverseColumns As New Xceed.Grid.ColumnManagerRow()
            With cmrTraverseColumns
                .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
                .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
            End With
            Dim dgdTraverseGrid As New Xceed.Grid.DetailGrid
            dgdTraverseGrid.HeaderRows.Add(cmrTraverseColumns)
            'Add The columns to the traverse grid child

            'Probe ID
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_PROBEID, GetType(String))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Probe" & ControlChars.CrLf & "ID"

            'PROBE TYPE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_PROBETYPE, GetType(String))
            gcolNew.ReadOnly = mblnReadOnly
            ' Probe type and pressure measure cells are edited through the shared mprobeTypeEditor
            ' and mpressMeasEditor instead of free text.
            gcolNew.CellEditorManager = mprobeTypeEditor
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Probe" & ControlChars.CrLf & "Type"

            'PRESS CODE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_PRESSCODE, GetType(String))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.CellEditorManager = mpressMeasEditor
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Pressure" & ControlChars.CrLf & "Measure"

            'TRAVERSE METHOD ID
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_TRAVMETHID, GetType(String))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Traverse" & ControlChars.CrLf & "Point ID"

            'VELOCITY COEFF
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_VELCOEF, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Calibration" & ControlChars.CrLf & "Coefficient"

            'PROBE DATE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_PROBEDATE, GetType(Date))
            gcolNew.ReadOnly = mblnReadOnly
            gcolNew.FormatSpecifier = MCONST_DATEFORMAT
            ' The probe date uses the same editor and format as the AETB exam date.
            gcolNew.CellEditorManager = mdateEditor
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Last" & ControlChars.CrLf & "Probe Date"

            'VELOCITY DIFFERENTIAL PRESSURE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_VELDIFF, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Differential" & ControlChars.CrLf & "Pressure"

            'SQUARE VELOCITY DIFFERENTIAL PRESSURE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_VELDIFFPRESS2, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Square Diff" & ControlChars.CrLf & "Pressure"

            'STACK TEMP
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_TTEMP, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Stack" & ControlChars.CrLf & "Temp"

            'POINT USED FOR WAF
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_USED, GetType(Boolean))
            ' This Boolean sets whether a traverse point takes part in the WAF calculation, and it
            ' follows mblnReadOnly like the other traverse inputs.
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Point Used" & ControlChars.CrLf & "for WAF"

            'TRAVERSE POINT NUMBER IN WAF CALCULATIONS
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_WAFCOUNT, GetType(Int32))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "WAF" & ControlChars.CrLf & "Points"

            'YAW ANGLE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_YAW, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Yaw" & ControlChars.CrLf & "Angle"

            'PITCH ANGLE
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_PITCH, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Pitch" & ControlChars.CrLf & "Angle"

            'VELOCITY
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_CALCVEL, GetType(Decimal))
            ' Calculated Velocity is the one read-only, grayed traverse column; Replacement
            ' Velocity next to it stays editable under mblnReadOnly.
            gcolNew.ReadOnly = True
            gcolNew.BackColor = ColorFunctions.GetGrayerColor(gcolNew.BackColor, 10)
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Calculated" & ControlChars.CrLf & "Velocity"

            'REPLACEMENT VELOCITY
            gcolNew = New Xceed.Grid.Column(MCONST_TRAVRUNCOL_REPLACEVEL, GetType(Decimal))
            gcolNew.ReadOnly = mblnReadOnly
            intFlowPos = dgdTraverseGrid.Columns.Add(gcolNew)
            cmrTraverseColumns.Cells(intFlowPos).Value = "Replacement" & ControlChars.CrLf & "Velocity"

            'Add the traverse grid to the flow grid.
            intDetailPos = dgdFlowGrid.DetailGridTemplates.Add(dgdTraverseGrid)

            'Attach ROW events to proper handlers
            Dim drTraverseWork As Xceed.Grid.DataRow = dgdFlowGrid.DetailGridTemplates(intDetailPos).DataRowTemplate
            ' Traverse rows get a third handler pair, so each level of the hierarchy has its own
            ' pair of edit handlers.
            AddHandler drTraverseWork.EndingEdit, AddressOf TraverseRowEndingEdit
            AddHandler drTraverseWork.EditEnded, AddressOf TraverseRowEditEnded
        End If

        'Make sure everything gets updated.
        Me.xceedRunGrid.UpdateDetailGrids()

    End Sub

    ''' <summary>
    ''' Maps a claim code to caption text: SingleLoad, NormalLoadExempt and OpRangeExempt each get a
    ''' sentence, and any other code, including an unset one, returns Nothing, which callers must
    ''' read as no text.
    ''' </summary>
    Private Function InfoProviderText(ByVal claim As TestClaimCodeType) As String
        Select Case claim
            Case TestClaimCodeType.SingleLoad
                Return "Single Level Claim (85% of history at one load)"
            Case TestClaimCodeType.NormalLoadExempt
                ' Both exemption texts add a second line, after a CrLf, saying that approval is
                ' required, which the single-load claim text does not.
                Return "Normal Level Exemption (unable to run single load RATA at normal load)" & ControlChars.CrLf & _
                                    "*** Requires EPA approval ***"
            Case TestClaimCodeType.OpRangeExempt
                Return "Operating Range Exemption (unable to run multi-load RATA at required load levels)" & ControlChars.CrLf & _
                                    "*** Requires EPA approval ***"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Create the FlowRATARunData object for each run that has none.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateFlowRATARunDataChildren(ByRef rsd As RATASummaryData)
        ' A missing summary, a missing run list and empty run entries are all skipped; runs that
        ' already have flow data keep it, so a second call changes nothing, and rsd itself is
        ' never reassigned despite ByRef.
        If rsd IsNot Nothing AndAlso rsd.RATARunData IsNot Nothing Then
            For Each rrd As RATARunData In rsd.RATARunData
                ' Each new FlowRATARunData starts empty, so its values come only from later edits
                ' or other code.
                If rrd IsNot Nothing AndAlso rrd.FlowRATARunData Is Nothing Then
                    Dim frrd As New FlowRATARunData
                    rrd.FlowRATARunData = frrd
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does the reverse of CreateFlowRATARunDataChildren with the same null guards: every non-null
    ''' run loses its FlowRATARunData, so running Delete and then Create leaves every run with a
    ''' fresh, empty flow object and the earlier flow values gone.
    ''' </summary>
    Private Sub DeleteFlowRataRunDataChildren(ByRef rsd As XmlQACert.RATASummaryData)
        If rsd IsNot Nothing AndAlso rsd.RATARunData IsNot Nothing Then
            For Each rrd As RATARunData In rsd.RATARunData
                If rrd IsNot Nothing Then
                    rrd.FlowRATARunData = Nothing
                End If
            Next
        End If
    End Sub
#End Region

End Class

End Namespace
