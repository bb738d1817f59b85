' Builds the calibration editor's display. One routine fills the component filter combo with each
' daily-calibratable component that is monitored during a given quarter. The other rebuilds the
' calibration grid from scratch: it defines the columns and a fixed multi-line header row, wires
' cell events through the data row template, then adds one data row per non-null entry in
' mCalibrations. Each row is tagged with its calibration, and its row index is recorded in
' calToGCIndexDict. Column field names double as the keys used to fill cells, so column setup must
' run before rows are filled. Progress goes to the caller's IProgress, from 5 up to 55 percent.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General

Partial Friend Class EditorData
  Inherits System.Windows.Forms.UserControl

#Region "Display Control Setup"

  ''' <summary>
  ''' Rebuilds the filter list for the quarter containing anyDateInQuarter. Any date in that quarter
  ''' gives the same list, because only the quarter's first date and last date-time are used. The
  ''' all-components entry always comes first, and it is the only entry when no monitoring plan is
  ''' loaded.
  ''' </summary>
  Private Sub PopulateComponentComboBox(ByVal anyDateInQuarter As Date)

    cboSelectedComponentFilter.Items.Clear()

    cboSelectedComponentFilter.Items.Add(MCONST_ROWSELECT_ALLCOMPS)

    If mMP IsNot Nothing Then
      ' Both bounds are inclusive in the overlap tests below: a record counts for the quarter when
      ' it begins on or before lastDateOfQ and ends on or after firstDateOfQ.
      Dim firstDateOfQ As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter)
      Dim lastDateOfQ As Date = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQuarter)
      Dim isSimplex As Boolean = mMP.IsSimplex_

      Dim blockText As String = ""
      Dim newCompText As String = ""
      For Each usp As IUnitStackPipe In mMP.UnitsStacksPipes_
        ' For a non-simplex plan, each entry is prefixed with the location ID and a space, so
        ' components in different locations stay distinct. For a simplex plan blockText stays
        ' empty and entries start with the component ID.
        If isSimplex = False Then
          blockText = usp.ID_ & " "
        End If

        For Each comp As ComponentData In usp.ComponentData
          'check only comps that can be calibrated
          Dim hasValidMonData As Boolean = False 'use this to prevent showing cal info for uspcompa that is not monitored/submitted in that quarter where there was a comp id  change.
          ' A component qualifies only if some monitoring system of the same location lists its
          ' CID with a span overlapping the quarter. Example: a component whose monitoring-system
          ' link ended the day before the quarter began fails EndDateHour_ >= firstDateOfQ and
          ' gets no entry, even though it can be calibrated daily.
          For Each monData As MonitoringSystemData In usp.MonitoringSystemData
            For Each monsysComp As MonitoringSystemComponentData In monData.MonitoringSystemComponentData
              If monsysComp.CID_ = comp.CID_ AndAlso
                  monsysComp.BeginDateHour_ <= lastDateOfQ AndAlso
                  monsysComp.EndDateHour_ >= firstDateOfQ Then
                hasValidMonData = True
                ' Exit For leaves only the component loop; the outer loop over monitoring systems
                ' keeps running, but the flag can no longer return to False.
                Exit For
              End If
            Next
          Next
          ' Both conditions must hold before any entry is added: the component supports daily
          ' calibration and is monitored within the quarter.
          If comp.CanBeCalibratedDaily_ Then

            If hasValidMonData Then
              'this one is easy:
              newCompText = String.Format(MCONST_ROWSELECT_COMPFORMAT, blockText, comp.ComponentID, comp.ComponentTypeCode.ToString, "")
              ' Entries are plain formatted strings built from blockText, component ID, type code
              ' and a suffix. The same text can arise more than once across locations and passes,
              ' so Contains keeps the list free of duplicates.
              If cboSelectedComponentFilter.Items.Contains(newCompText) = False Then
                cboSelectedComponentFilter.Items.Add(newCompText)
              End If

              'now handle the  rhinited case
              Dim isValidRHITest As Boolean = False
              ' A component with an analyzer range flagged Rhinit for any part of the quarter gets
              ' two extra entries, with /L and /H suffixes, after its plain entry. The range test
              ' uses the same inclusive overlap as the monitoring check, and a null
              ' AnalyzerRangeData simply yields no range entries.
              If comp.AnalyzerRangeData IsNot Nothing Then
                For Each ard As AnalyzerRangeData In comp.AnalyzerRangeData
                  If ard.DualRangeIndicator = IndicatorType.Rhinit AndAlso
                      ard.EndDateHour_() >= firstDateOfQ AndAlso
                      ard.BeginDateHour_ <= lastDateOfQ Then
                    isValidRHITest = True
                    Exit For
                  End If
                Next
              End If
              If isValidRHITest Then
                'first low
                newCompText = String.Format(MCONST_ROWSELECT_COMPFORMAT, blockText, comp.ComponentID, comp.ComponentTypeCode.ToString, "/L")
                If cboSelectedComponentFilter.Items.Contains(newCompText) = False Then
                  cboSelectedComponentFilter.Items.Add(newCompText)
                End If
                'then high
                newCompText = String.Format(MCONST_ROWSELECT_COMPFORMAT, blockText, comp.ComponentID, comp.ComponentTypeCode.ToString, "/H")
                If cboSelectedComponentFilter.Items.Contains(newCompText) = False Then
                  cboSelectedComponentFilter.Items.Add(newCompText)
                End If

              End If 'rhinit to tween RHITest
            End If 'allowing calibration input into monitored uspcompa and not prior to introduction
          End If   'if can be calibrated daily
        Next
      Next
    End If

  End Sub

  ''' <summary>
  ''' Where we actually setup and display the report stuff in the grid control.
  ''' </summary>
  Private Sub ShowData_CalibrationData(ByVal progress As IProgress)
    'sometimes we can really stop GDI wasting resources
    gcCalibrations.CellEditorManagerMapping.Clear()

    'setup share managers:
    Dim numericViewer As New CustomNumericViewer(Me.mWarningColor, Me.mSeriousColor)
    ' Each viewer object is shared by every column that uses it, and all are built from the same
    ' warning and serious colors, so highlighting is consistent across text, numeric, checkbox and
    ' time cells.
    Dim textViewer As New CustomTextViewer(Me.mWarningColor, Me.mSeriousColor)
    Dim boolViewer As New CustomCheckBoxViewer(Me.mWarningColor, Me.mSeriousColor)
    Dim dateViewer As New CustomTimeViewer(Me.mWarningColor, Me.mSeriousColor)
    ' Only the cylinder gas type column uses this editor; its activating and deactivating events
    ' are hooked in the template loop below.
    Dim gasCodeCM As New Xceed.Grid.Editors.TextEditor(New XceedGasCodeEditor)
    'datetime columns need their own cellmanager to use the proper format:
    Dim dateCM As New Xceed.Grid.Editors.CellEditorManager(New TimeTextBox(MCONST_TIMEFORMAT), "Time", True, True)
    ' Two editor managers are needed because the format passed to TimeTextBox differs: injection
    ' times use MCONST_TIMEFORMAT and cylinder expiration uses MCONST_DATEFORMAT. dateCM is shared
    ' by both injection time columns.
    Dim expDateCM As New Xceed.Grid.Editors.CellEditorManager(New TimeTextBox(MCONST_DATEFORMAT), "Time", True, True)

    ' Clearing the grid drops earlier columns and rows, so this routine can be called again to
    ' rebuild the whole display. calToGCIndexDict is cleared alongside it, so stale row indexes
    ' never survive a rebuild.
    Me.gcCalibrations.Clear()
    Me.gcCalibrations.AllowCellNavigation = True
    Me.gcCalibrations.SelectionMode = SelectionMode.MultiExtended
    Me.gcCalibrations.Trimming = StringTrimming.EllipsisCharacter
    Me.gcCalibrations.ScrollBars = Xceed.Grid.GridScrollBars.None

    'Here we'll add a column for each data column, and initialize its properties:
    calToGCIndexDict.Clear()

    'main header row:
    Dim mainHeaderRow As New Xceed.Grid.ColumnManagerRow 'to display custom elements, add a managerrow to the columnmanager.dataheaders or footers collections.
    mainHeaderRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
    mainHeaderRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
    ' The header row is added before any column. Each later column's title is then written into
    ' this row's cell at that column's Index, so titles line up by column position.
    gcCalibrations.FixedHeaderRows.Add(mainHeaderRow)

    'parameter name -typically specie_Systemdesignationcode but it can be flow.
    Dim paramColumn As New Xceed.Grid.Column(MCONST_CALCOLUMN_PARAM, GetType(String))
    paramColumn.CellViewerManager = textViewer
    paramColumn.ReadOnly = True
    ' Fixed columns (parameter, icon, location, time and test type) stay in place when the grid
    ' scrolls horizontally, keeping each row's identity visible.
    paramColumn.Fixed = True
    gcCalibrations.Columns.Add(paramColumn)
    Dim pcell As Xceed.Grid.Cell = mainHeaderRow.Cells(paramColumn.Index)
    pcell.Value = "Parameter"
    pcell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'Valid Column
    Dim iconColumn As New Xceed.Grid.Column(MCONST_CALCOLUMN_ICON)
    iconColumn.Title = ""
    iconColumn.ReadOnly = True
    ' The icon column is untyped and has no title. It is excluded from width fitting at the end,
    ' so it keeps this narrow width.
    iconColumn.Width = 28
    iconColumn.CanBeSorted = False ''not sure I want to check the icon column.
    iconColumn.CanBeGrouped = False
    iconColumn.Fixed = True
    gcCalibrations.Columns.Add(iconColumn)

    'uspid
    Dim uspColumn As New Xceed.Grid.Column(MCONST_CALCOLUMN_USP, GetType(String))
    uspColumn.ReadOnly = True
    uspColumn.Fixed = True
    gcCalibrations.Columns.Add(uspColumn)
    Dim ucell As Xceed.Grid.Cell = mainHeaderRow.Cells(uspColumn.Index)
    ucell.Value = "Location" & ControlChars.CrLf & "ID"
    ucell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'timestamp - not explicitly named in the db, unless you look at the provided excel template, you won't see this documented, but 
    'the timestamp field is the "time" field in our datasource.
    Dim timeColumn As New Xceed.Grid.Column("TimeStamp", GetType(DateTime))
    ' The field name here is the literal TimeStamp, which is used again when filling cells and
    ' when skipping width fitting; all three must match. The width of 130 survives because this
    ' column is excluded from fitting.
    timeColumn.FormatSpecifier = MCONST_TIMEFORMAT
    timeColumn.ReadOnly = True
    timeColumn.Width = 130
    timeColumn.Fixed = True
    gcCalibrations.Columns.Add(timeColumn)
    Dim tcell As Xceed.Grid.Cell = mainHeaderRow.Cells(timeColumn.Index)
    tcell.Value = "Time"
    tcell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'Calibration type
    Dim typeColumn As New Xceed.Grid.Column(MCONST_CALCOLUMN_CALTYPE, GetType(String))
    ' Filled per row with INTCHK for interference tests and DAYCAL otherwise.
    typeColumn.ReadOnly = True
    typeColumn.Fixed = True
    gcCalibrations.Columns.Add(typeColumn)
    Dim ccell As Xceed.Grid.Cell = mainHeaderRow.Cells(typeColumn.Index)
    ccell.Value = "Test" & ControlChars.CrLf & "Type"
    ccell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'componentID
    Dim compIDColumn As New Xceed.Grid.Column(MCONST_CALCOLUMN_CID, GetType(String))
    compIDColumn.CellViewerManager = textViewer
    gcCalibrations.Columns.Add(compIDColumn)
    Dim cidCell As Xceed.Grid.Cell = mainHeaderRow.Cells(compIDColumn.Index)
    ' Unlike the columns before it, the CID column is editable, and its header shows the
    ' field-name constant itself rather than a separate label.
    cidCell.Value = MCONST_CALCOLUMN_CID
    cidCell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'passfail
    Dim colPass As New Xceed.Grid.Column(MCONST_CALCOLUMN_PASS, GetType(String))
    colPass.ReadOnly = True
    gcCalibrations.Columns.Add(colPass)
    Dim ci As Xceed.Grid.Cell = mainHeaderRow.Cells(colPass.Index)
    ci.Value = MCONST_CALCOLUMN_PASS
    ci.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'Online
    Dim colOnline As New Xceed.Grid.Column(MCONST_CALCOLUMN_ONLINE, GetType(Boolean))
    colOnline.CellViewerManager = boolViewer
    gcCalibrations.Columns.Add(colOnline)
    ci = mainHeaderRow.Cells(colOnline.Index)
    ci.Value = MCONST_CALCOLUMN_ONLINE
    ci.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'zero injection fields:
    Dim titlecell As Xceed.Grid.Cell

    ' Zero-injection columns share mZeroColor and upscale columns share mUpscaleColor, which
    ' groups each injection visually. In each group the measured value is read-only, while the
    ' reference value, duplicate flag and time stay editable.
    Dim colZeroReference As New Xceed.Grid.Column(MCONST_CALCOLUMN_ZEROREF, GetType(Decimal))
    colZeroReference.CellViewerManager = numericViewer
    colZeroReference.BackColor = mZeroColor
    gcCalibrations.Columns.Add(colZeroReference)
    titlecell = mainHeaderRow.Cells(colZeroReference.Index)
    titlecell.Value = "Zero" & ControlChars.CrLf & "Reference" & ControlChars.CrLf & "Value"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colZeroMeasurement As New Xceed.Grid.Column(MCONST_CALCOLUMN_ZEROMEAS, GetType(Decimal))
    colZeroMeasurement.CellViewerManager = numericViewer
    colZeroMeasurement.BackColor = mZeroColor
    colZeroMeasurement.ReadOnly = True
    gcCalibrations.Columns.Add(colZeroMeasurement)
    titlecell = mainHeaderRow.Cells(colZeroMeasurement.Index)
    titlecell.Value = "Zero" & ControlChars.CrLf & "Measured" & ControlChars.CrLf & "Value"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colZeroDup As New Xceed.Grid.Column(MCONST_CALCOLUMN_ZERODUP, GetType(Boolean))
    colZeroDup.CellViewerManager = boolViewer
    colZeroDup.BackColor = mZeroColor
    gcCalibrations.Columns.Add(colZeroDup)
    titlecell = mainHeaderRow.Cells(colZeroDup.Index)
    titlecell.Value = "Zero" & ControlChars.CrLf & "Duplicate" & ControlChars.CrLf & "Injection"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colZeroTime As New Xceed.Grid.Column(MCONST_CALCOLUMN_ZEROTIME, GetType(DateTime))
    colZeroTime.FormatSpecifier = MCONST_TIMEFORMAT
    colZeroTime.CellViewerManager = dateViewer
    colZeroTime.CellEditorManager = dateCM
    colZeroTime.Width = 130
    colZeroTime.BackColor = mZeroColor
    gcCalibrations.Columns.Add(colZeroTime)
    titlecell = mainHeaderRow.Cells(colZeroTime.Index)
    titlecell.Value = "Zero" & ControlChars.CrLf & "Injection" & ControlChars.CrLf & "Time"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'now setup upscale injection fields
    Dim colSpanReference As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANREF, GetType(Decimal))
    colSpanReference.CellViewerManager = numericViewer
    colSpanReference.BackColor = mUpscaleColor
    gcCalibrations.Columns.Add(colSpanReference)
    titlecell = mainHeaderRow.Cells(colSpanReference.Index)
    titlecell.Value = "Upscale" & ControlChars.CrLf & "Reference" & ControlChars.CrLf & "Value"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colSpanMeasure As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANMEAS, GetType(Decimal))
    colSpanMeasure.CellViewerManager = numericViewer
    colSpanMeasure.BackColor = mUpscaleColor
    colSpanMeasure.ReadOnly = True
    gcCalibrations.Columns.Add(colSpanMeasure)
    titlecell = mainHeaderRow.Cells(colSpanMeasure.Index)
    titlecell.Value = "Upscale" & ControlChars.CrLf & "Measured" & ControlChars.CrLf & "Value"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colSpanDup As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANDUP, GetType(Boolean))
    colSpanDup.CellViewerManager = boolViewer
    colSpanDup.BackColor = mUpscaleColor
    gcCalibrations.Columns.Add(colSpanDup)
    titlecell = mainHeaderRow.Cells(colSpanDup.Index)
    titlecell.Value = "Upscale" & ControlChars.CrLf & "Duplicate" & ControlChars.CrLf & "Injection"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Dim colSpanTime As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANTIME, GetType(DateTime))
    colSpanTime.FormatSpecifier = MCONST_TIMEFORMAT
    colSpanTime.CellViewerManager = dateViewer
    colSpanTime.CellEditorManager = dateCM
    colSpanTime.Width = 130
    colSpanTime.BackColor = mUpscaleColor
    gcCalibrations.Columns.Add(colSpanTime)
    titlecell = mainHeaderRow.Cells(colSpanTime.Index)
    titlecell.Value = "Upscale" & ControlChars.CrLf & "Injection" & ControlChars.CrLf & "Time"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'InstrumentSpan
    Dim colspan As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPAN, GetType(Decimal))
    colspan.CellViewerManager = numericViewer
    gcCalibrations.Columns.Add(colspan)
    titlecell = mainHeaderRow.Cells(colspan.Index)
    titlecell.Value = "Instrument" & ControlChars.CrLf & "Span"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'InstrumentScale
    Dim colspanscale As New Xceed.Grid.Column(MCONST_CALCOLUMN_SCALE, GetType(String))
    colspanscale.ReadOnly = True
    gcCalibrations.Columns.Add(colspanscale)
    titlecell = mainHeaderRow.Cells(colspanscale.Index)
    titlecell.Value = "Instrument" & ControlChars.CrLf & "Scale"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'CYLVENDOR
    Dim colspanCylVendor As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANCYL_VENDOR, GetType(String))
    colspanCylVendor.BackColor = mUpscaleColor
    colspanCylVendor.CellViewerManager = textViewer
    gcCalibrations.Columns.Add(colspanCylVendor)
    titlecell = mainHeaderRow.Cells(colspanCylVendor.Index)
    titlecell.Value = "Cylinder" & ControlChars.CrLf & "Vendor"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'CYLID
    Dim colspanCylID As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANCYL_ID, GetType(String))
    colspanCylID.BackColor = mUpscaleColor
    colspanCylID.CellViewerManager = textViewer
    gcCalibrations.Columns.Add(colspanCylID)
    titlecell = mainHeaderRow.Cells(colspanCylID.Index)
    titlecell.Value = "Cylinder" & ControlChars.CrLf & "Serial #"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'colspanCylEXP
    Dim colspanCylExp As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANCYL_EXP, GetType(DateTime))
    ' Expiration uses the date-only format and editor and a narrower width of 70, which is also
    ' preserved by excluding it from fitting.
    colspanCylExp.BackColor = mUpscaleColor
    colspanCylExp.FormatSpecifier = MCONST_DATEFORMAT
    colspanCylExp.CellViewerManager = dateViewer
    colspanCylExp.CellEditorManager = expDateCM
    colspanCylExp.Width = 70
    gcCalibrations.Columns.Add(colspanCylExp)
    titlecell = mainHeaderRow.Cells(colspanCylExp.Index)
    titlecell.Value = "Cylinder" & ControlChars.CrLf & "Expiration"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'colspanCylGastype
    Dim colspancylgasType As New Xceed.Grid.Column(MCONST_CALCOLUMN_SPANCYL_GASTYPE, GetType(String))
    colspancylgasType.BackColor = mUpscaleColor
    colspancylgasType.CellViewerManager = textViewer
    colspancylgasType.CellEditorManager = gasCodeCM
    colspancylgasType.Width = 90
    gcCalibrations.Columns.Add(colspancylgasType)
    titlecell = mainHeaderRow.Cells(colspancylgasType.Index)
    titlecell.Value = "Cylinder" & ControlChars.CrLf & "Gas Type"
    titlecell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    'okay now that columns are created, update the DRT cells with custom event handlers:
    'Tried setting up individual style templates for dates, booleans, and numerics; while this was faster (like, seemingly instantaneous vs takes
    'a half second or so), it did not seem to apply the numeric value change event handler that I created, so I really couldn't make the save state
    'thing work...
    For Each dtcell As Xceed.Grid.Cell In gcCalibrations.DataRowTemplate.Cells
      'going to setup a couple of their events
      AddHandler dtcell.MouseEnter, AddressOf Me.DataCell_MouseEnter
      ' Handlers go on the data row template's cells, which exist only once the columns above are
      ' added, so this loop must follow column creation and precede AddNew. Rows created
      ' afterwards take their cells from this template, giving each data cell the class's mouse,
      ' edit and value-change handlers.
      AddHandler dtcell.MouseLeave, AddressOf Me.DataCell_MouseLeave
      AddHandler dtcell.EnteringEdit, AddressOf Me.DataCell_EnteringEdit
      AddHandler dtcell.ValueChanging, AddressOf Me.DataCell_ValueChanging
      AddHandler dtcell.ValueChanged, AddressOf Me.DataCell_ValueChanged
      ' Only the gas type column's cell carries gasCodeCM, so its handlers are attached once per
      ' rebuild. A new gasCodeCM is created on each call, so handlers never pile up on an earlier
      ' instance.
      If dtcell.CellEditorManager Is gasCodeCM Then
        AddHandler gasCodeCM.ActivatingControl, AddressOf XceedGasCodeEditor.ActivatingControl
        AddHandler gasCodeCM.DeactivatingControl, AddressOf XceedGasCodeEditor.DeactivatingControl
      End If
    Next

    'herein my displays be built
    Dim stepPercentComplete As Integer = 5
    progress.UpdateProgress(stepPercentComplete, 100)
    ' Worked example: with 90 calibrations, stepCheck is 90 \ 9 = 10, so every 10 filled rows add
    ' 5 percent and the ninth step reaches 50. Integer division drops the remainder, so with 95
    ' entries the last 5 rows add nothing. With fewer than 9 entries stepCheck is 0, no step fires
    ' after a filled row, and progress jumps to 50 after the loop.
    Dim stepCheck As Integer = mCalibrations.Count \ 9
    Dim curVal As Integer = 0
    For Each cal As IDailyQAData In mCalibrations
      ' Null entries get no row and do not advance curVal, so they do not count toward progress
      ' steps.
      If Not cal Is Nothing Then

        'create a row for each of the cal;
        Dim newDR As Xceed.Grid.DataRow
        ' AddNew leaves the row pending until EndEdit at the end of this block, so all cells are
        ' filled before the row is committed.
        newDR = gcCalibrations.DataRows.AddNew
        curVal += 1

        'attach cal to row
        Dim cltag As New CalibrationRowTag
        ' The tag keeps the source calibration on the row, so later row handling can reach the
        ' calibration directly from the grid row.
        cltag.Calibration = cal
        newDR.Tag = cltag

        'now fill in some basic fields in the row that will not vary by test type:
        With newDR.Cells

          ' Cells are addressed by column field name, so these keys must match the names given
          ' when the columns were created.
          .Item("TimeStamp").Value = cal.RecordTime
          .Item(MCONST_CALCOLUMN_USP).Value = cal.USPID
          .Item(MCONST_CALCOLUMN_PARAM).Value = cal.ParamName
          If cal.IsInterferenceTest Then
            .Item(MCONST_CALCOLUMN_CALTYPE).Value = "INTCHK"
          Else
            .Item(MCONST_CALCOLUMN_CALTYPE).Value = "DAYCAL"
          End If

          .Item(MCONST_CALCOLUMN_CID).Value = cal.CID
          ' The Online checkbox shows the inverse of IsTestOffline.
          .Item(MCONST_CALCOLUMN_ONLINE).Value = (Not cal.IsTestOffline)

          ' Instrument span is shown only for daily calibrations that have a value; interference
          ' tests always get an empty span cell.
          If Not cal.IsInterferenceTest Then
            If cal.InstrumentSpan.HasValue Then
              .Item(MCONST_CALCOLUMN_SPAN).Value = cal.InstrumentSpan.Value
            Else
              .Item(MCONST_CALCOLUMN_SPAN).Value = Nothing
            End If
          Else
            .Item(MCONST_CALCOLUMN_SPAN).Value = Nothing
          End If

          ' Zero-injection cells are written only when a zero injection record exists; otherwise
          ' they keep whatever the new row started with. Nullable values are unwrapped when
          ' present and written as Nothing when absent.
          If cal.HasZeroInjectionRecord = True Then
            'each of these injection fields should probably and checks, but for now, might as well see if it works.

            If cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue = True Then
              .Item(MCONST_CALCOLUMN_ZEROREF).Value = cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).Value
            Else
              .Item(MCONST_CALCOLUMN_ZEROREF).Value = Nothing
            End If

            If cal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue = True Then
              .Item(MCONST_CALCOLUMN_ZEROMEAS).Value = cal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).Value
            Else
              .Item(MCONST_CALCOLUMN_ZEROMEAS).Value = Nothing
            End If

            ' Injection end times are blanked for interference tests even when a timestamp exists,
            ' matching the span rule above.
            If Not cal.IsInterferenceTest Then
              If cal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).HasValue = True Then
                .Item(MCONST_CALCOLUMN_ZEROTIME).Value = cal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).Value
              Else
                .Item(MCONST_CALCOLUMN_ZEROTIME).Value = Nothing
              End If
            Else
              .Item(MCONST_CALCOLUMN_ZEROTIME).Value = Nothing
            End If
          End If

          ' The upscale block mirrors the zero block and also fills cylinder vendor, serial,
          ' expiration and gas type, which are read only from the upscale injection.
          If cal.HasUpscaleInjectionRecord = True Then
            'each of these injection fields should probably and checks, but for now, might as well see if it works.

            If cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue = True Then
              .Item(MCONST_CALCOLUMN_SPANREF).Value = cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).Value
            Else
              .Item(MCONST_CALCOLUMN_SPANREF).Value = Nothing
            End If

            If cal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue = True Then
              .Item(MCONST_CALCOLUMN_SPANMEAS).Value = cal.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).Value
            Else
              .Item(MCONST_CALCOLUMN_SPANMEAS).Value = Nothing
            End If

            If Not cal.IsInterferenceTest Then
              If cal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue = True Then
                .Item(MCONST_CALCOLUMN_SPANTIME).Value = cal.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).Value
              Else
                .Item(MCONST_CALCOLUMN_SPANTIME).Value = Nothing
              End If
            Else
              .Item(MCONST_CALCOLUMN_SPANTIME).Value = Nothing
            End If

            'Cylinder Information
            .Item(MCONST_CALCOLUMN_SPANCYL_VENDOR).Value = cal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)
            .Item(MCONST_CALCOLUMN_SPANCYL_ID).Value = cal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale)
            If cal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale).HasValue = True Then
              .Item(MCONST_CALCOLUMN_SPANCYL_EXP).Value = cal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale).Value
            Else
              .Item(MCONST_CALCOLUMN_SPANCYL_EXP).Value = Nothing
            End If
            .Item(MCONST_CALCOLUMN_SPANCYL_GASTYPE).Value = cal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)
          End If
        End With

        ' calToGCIndexDict maps each calibration object to its grid row index. A calibration seen
        ' twice still gets a second row, but only the first index is kept, and major message
        ' BUICAL-0003 is raised for the duplicate.
        If calToGCIndexDict.ContainsKey(cal) = False Then
          calToGCIndexDict.Add(cal, newDR.Index)

        Else
          MessageRaising.RaiseMessage(SeverityLevel.Major, "BUICAL-0003", "Duplicate calibration object found in calibration import.")
        End If

        ' EndEdit commits the row; it runs for every non-null calibration, duplicates included.
        newDR.EndEdit()
      End If

      If curVal = stepCheck Then
        stepPercentComplete += 5
        progress.UpdateProgress(stepPercentComplete, 100)
        curVal = 0
      End If

    Next

    ' Progress is forced to 50 here whatever the stepping reached, covering remainder rows and
    ' short lists.
    stepPercentComplete = 50
    progress.UpdateProgress(stepPercentComplete, 100)

    For Each gcc As Xceed.Grid.Column In gcCalibrations.Columns
      ' Columns are sized to their content, except the icon column and the three date/time
      ' columns, which keep the fixed widths set above.
      If gcc.FieldName <> MCONST_CALCOLUMN_ICON AndAlso
         gcc.FieldName <> "TimeStamp" AndAlso
         gcc.FieldName <> MCONST_CALCOLUMN_ZEROTIME AndAlso
         gcc.FieldName <> MCONST_CALCOLUMN_SPANTIME AndAlso
          gcc.FieldName <> MCONST_CALCOLUMN_SPANCYL_EXP Then
        gcc.Width = gcc.GetFittedWidth
      End If
    Next

    stepPercentComplete += 5
    progress.UpdateProgress(stepPercentComplete, 100)

    ' Header height is fitted last, after column widths are final, so the multi-line titles built
    ' with CrLf are fully shown.
    mainHeaderRow.Height = mainHeaderRow.GetFittedHeight(Xceed.Grid.AutoHeightMode.InRowsWithText)
  End Sub
#End Region

End Class
