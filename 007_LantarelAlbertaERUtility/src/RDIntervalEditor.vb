''' <summary>
''' Builds an editable grid of one report interval's data and tracks user edits to it until they are
''' saved. SetData clears the grid and adds a fixed time column, then a status column and per-item
''' data columns for each station that has operation flagging at the report interval, then one row
''' per interval, and finally attaches edit handlers to the editable cells of the row template. Each
''' column's ColumnTag records what the column shows and where its data comes from; row filling,
''' filtering and saving all read it back. Editable cells keep their stored data point in the cell
''' Tag, and the edit handlers check the input, write it into that point and record the point in
''' mUnsavedEdits. Saving sends every recorded point through mDI and clears the record only when all
''' of them succeed, while the two toolbar filters hide columns and rows without rebuilding
''' anything.
''' </summary>
Public Class RDIntervalEditor
    Implements ControlInterfaces.IAEREditableControl

    ''' <summary>
    ''' Per-column metadata kept in Column.Tag. The row loop, the filter and the edit handlers cast
    ''' Tag back to this type and read ColumnType without a null check, so every column added to the
    ''' grid needs one.
    ''' </summary>
    Friend Class ColumnTag
        Friend ColumnType As ColumnCategoryEnum
        ''' <summary>
        ''' StatusConfig is the station's status definition; the station filter reads its StationID.
        ''' Configuration is the status definition again for status columns and the report item for
        ''' data columns. Both are Nothing for the time column.
        ''' </summary>
        Friend StatusConfig As AERConfigDefs.AERConfigItem
        Friend Configuration As AERConfigDefs.AERConfigItem
        Friend VMVSubType As VMVModifierEnum
        ''' <summary>
        ''' Chooses which of an item's reporting setups (interval or availability) supplies PID,
        ''' duration, reading type and VMV code when a cell is filled or saved.
        ''' </summary>
        Friend ConfigSource As AERConfigDefs.AERConfigItem.ReportingTypeEnum

        Friend Sub New(ByVal type As ColumnCategoryEnum, ByVal opconfig As AERConfigDefs.AERConfigItem, _
                       ByVal config As AERConfigDefs.AERConfigItem, ByVal vmvModifier As VMVModifierEnum, ByVal source As AERConfigDefs.AERConfigItem.ReportingTypeEnum)
            ColumnType = type
            StatusConfig = opconfig
            Configuration = config
            VMVSubType = vmvModifier
            ConfigSource = source
        End Sub
    End Class

    ''' <summary>
    ''' Category of a column. The time column is added first, and the row loop handles it as a
    ''' special case because its tag has no Configuration.
    ''' </summary>
    Friend Enum ColumnCategoryEnum
        TStamp
        OpStatus
        VMVData
    End Enum

    ''' <summary>
    ''' Subtype of a VMVData column. The member's ToString becomes the last part of the column name,
    ''' so renaming a member changes the generated column names.
    ''' </summary>
    Friend Enum VMVModifierEnum
        Value
        AnalyzerDataCode
        OpMode
        DataQuality
        Comment
        ERCCallReference
    End Enum

    ''' <summary>
    ''' Pending edits, keyed by the data point object each edit was written into. The value is the
    ''' ColumnTag of the first column edited for that point; on save its Configuration and
    ''' ConfigSource choose the PID and table. A point appears at most once.
    ''' </summary>
    Private mUnsavedEdits As Dictionary(Of AERDataImport.DataPointBasic_AERData, ColumnTag)
    ''' <summary>
    ''' These two texts are shown in the row filter combo box and also act as its keys:
    ''' HideOrShowColumnsAndRows compares the box's Text against mFilter_OnlineIntervals.
    ''' </summary>
    Private mFilter_AllIntervals As String = "All Data"
    Private mFilter_OnlineIntervals As String = "Online Data"

#Region "Common Column Name Strings"
    Friend Const MCONST_RDCOLUMN_TSTAMP As String = "TimeStamp"
    ''' <summary>
    ''' Station id padded to eight digits, so station 1234 gives the column name "00001234:Status".
    ''' </summary>
    Friend Const MCONST_RDCOLUMN_STATIONSTATUS As String = "{0:00000000}:Status"
    ''' <summary>
    ''' Station id padded to eight digits, VMV code padded to six, then the names of the duration,
    ''' the reading type and the modifier. For example, station 12 and code 42 give names that begin
    ''' "00000012:000042:" and end ":Value", ":Comment" and so on.
    ''' </summary>
    Friend Const MCONST_RDCOLUMN_VMVDATA As String = "{0:00000000}:{1:000000}:{2}:{3}:{4}"
#End Region

#Region "Lookup combobox member data"
    ''' <summary>
    ''' Drop-down lists used as cell editors. Each grid editor wraps the combo box created just
    ''' before it in the constructor.
    ''' </summary>
    Private mT6ComboBox As AERCodeComboBoxes.AERTable6ComboBox_InvalidCodes = Nothing
    Private mT10ComboBox As AERCodeComboBoxes.AERTable10ComboBox_ValidCodes = Nothing
#End Region

#Region "Lookup cell editor grid editor member data"
    ''' <summary>
    ''' Assigned as CellEditorManager to the analyzer code columns (table 6) and the data quality
    ''' columns (table 10) respectively.
    ''' </summary>
    Private mT6GridEditor As AERCodeComboBoxes.GridEditor_AERTable6 = Nothing
    Private mT10GridEditor As AERCodeComboBoxes.GridEditor_AERTable10 = Nothing
#End Region

    ''' <summary>
    ''' Set by SetData and used only when saving, to write edited data point values back.
    ''' </summary>
    Private mDI As Lantarel.Common.CedarAxBridge.DIWrapper = Nothing
    ''' <summary>
    ''' Interval of the last SetData call, exposed through IntervalType.
    ''' </summary>
    Private mIntervalType As AERReportDefs.AERTable3Enum

    ''' <summary>
    ''' Raised only by the reload toolbar button. The control does not reload itself.
    ''' </summary>
    Public Event ReloadRequested As ControlInterfaces.IAEREditableControl.ReloadRequestedEventHandler Implements ControlInterfaces.IAEREditableControl.ReloadRequested

    ''' <summary>
    ''' InitializeComponent has to run first because it creates the grid and the toolbar combo boxes
    ''' used below. Setting the row filter's SelectedIndex raises SelectedIndexChanged, which runs
    ''' the filter against a grid that has no columns yet, so nothing changes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        mUnsavedEdits = New Dictionary(Of AERDataImport.DataPointBasic_AERData, ColumnTag)()
        mT6ComboBox = New AERCodeComboBoxes.AERTable6ComboBox_InvalidCodes()
        mT6GridEditor = New AERCodeComboBoxes.GridEditor_AERTable6(mT6ComboBox)
        mT10ComboBox = New AERCodeComboBoxes.AERTable10ComboBox_ValidCodes()
        mT10GridEditor = New AERCodeComboBoxes.GridEditor_AERTable10(mT10ComboBox)
        ToolStripComboBox1.Items.Clear()
        ToolStripComboBox2.Items.Clear()
        ToolStripComboBox2.Items.Add(mFilter_AllIntervals)
        ToolStripComboBox2.Items.Add(mFilter_OnlineIntervals)
        ToolStripComboBox2.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from scratch: the column layout comes from config and the cell
    ''' contents from data, for intervals starting at reportStart up to but not including reportEnd.
    ''' Entries in mUnsavedEdits are not cleared, so edits recorded before a rebuild stay pending.
    ''' If the interval has no minute length, the grid and station list are left empty.
    ''' </summary>
    Public Sub SetData(ByVal reportStart As DateTime, ByVal reportEnd As DateTime, ByVal reportInterval As AERReportDefs.AERTable3Enum, ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal config As AERConfigDefs.AERApprovalConfigurationDictionary, ByVal data As AERDataImport.AERData)
        mDI = di
        mIntervalType = reportInterval
        GridControl1.Clear()
        GridControl1.AllowCellNavigation = True
        GridControl1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        GridControl1.Trimming = StringTrimming.EllipsisCharacter
        GridControl1.ScrollBars = CType(0, Xceed.Grid.GridScrollBars)
        ToolStripComboBox1.Items.Clear()
        Dim currentTime As DateTime = reportStart
        ' Monthly and quarterly periods vary in length, so for those two intervals the minute
        ' count is taken again for the period that starts at reportStart.
        Dim intervalMinutes As System.Nullable(Of Integer) = AERReportDefs.Table3EnumMinuteInterval(reportInterval, False, Nothing)
        If reportInterval = AERReportDefs.AERTable3Enum.MON_1 OrElse reportInterval = AERReportDefs.AERTable3Enum.QTR_1 Then
            intervalMinutes = AERReportDefs.Table3EnumMinuteInterval(reportInterval, False, reportStart)
        End If
        ' Without a minute length no columns or rows are built, and the station combo box keeps
        ' whatever Enabled state it had before.
        If intervalMinutes.HasValue Then
            Dim headerRow As Xceed.Grid.ColumnManagerRow = New Xceed.Grid.ColumnManagerRow() With {.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top, .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center}
            GridControl1.FixedHeaderRows.Add(headerRow)
            ' Counts every configured station, including those that end up with no columns. With
            ' one station or none, the station id prefix is left out of the data column headers.
            Dim singleStation As Boolean = config.Stations.Count <= 1
            Dim columnName As String = MCONST_RDCOLUMN_TSTAMP
            ' The time column is fixed, read-only and 130 pixels wide. Its tag carries no
            ' configuration, which the row loop depends on when it special-cases TStamp.
            Dim column As Xceed.Grid.Column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = True, .Fixed = True, .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left, .Width = 130, _
                .Tag = New ColumnTag(ColumnCategoryEnum.TStamp, Nothing, Nothing, VMVModifierEnum.Value, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
            GridControl1.Columns.Add(column)
            With headerRow.Cells(column.Index)
                .Value = "Time"
                .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
            End With

            ' A station adds nothing at all (no status column, no data columns, no entry in the
            ' station filter) unless it has a status definition and its flagging data holds an
            ' entry for the report interval.
            For Each station As AERConfigDefs.AERStationConfiguration In config.Stations
                Dim pid As Integer = 0
                Dim interval As System.Nullable(Of AERReportDefs.AERTable3Enum) = Nothing
                Dim stationId As Integer = 0
                If station.StationStatusDefinition IsNot Nothing Then
                    stationId = station.StationStatusDefinition.StationID
                    If data.IntervalOperationFlagging.ContainsKey(stationId) AndAlso data.IntervalOperationFlagging(stationId).ContainsKey(reportInterval) Then
                        ' The id is listed in the same eight-digit form used in the column names.
                        ' HideOrShowColumnsAndRows reads it back with IsNumeric and CInt, which
                        ' drop the leading zeros, so "00001234" becomes 1234.
                        ToolStripComboBox1.Items.Add(String.Format("{0:00000000}", stationId))
                        columnName = String.Format(MCONST_RDCOLUMN_STATIONSTATUS, stationId)
                        column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = True, _
                            .Tag = New ColumnTag(ColumnCategoryEnum.OpStatus, station.StationStatusDefinition, station.StationStatusDefinition, VMVModifierEnum.Value, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                        GridControl1.Columns.Add(column)
                        With headerRow.Cells(column.Index)
                            .Value = "Station" & vbCrLf & String.Format("{0:00000000}", stationId) & vbCrLf & "Status"
                            .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                        End With

                        ' Each item can add up to six interval columns (value, analyzer code, op
                        ' mode, quality, and optionally comment and ERC call) and, separately, up
                        ' to two availability columns.
                        For Each item As AERConfigDefs.AERConfigItem In station.ReportDetailDefinitions
                            pid = item.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                            interval = item.Interval(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                            ' The result is True only when the item's interval PID has loaded data
                            ' and its interval equals the report interval. If the interval is
                            ' Nothing the comparison gives Nothing, and the If below treats that
                            ' as False, so the item is skipped.
                            Dim includeInterval As System.Nullable(Of Boolean) = data.PIDData.ContainsKey(pid) AndAlso interval = reportInterval
                            If includeInterval AndAlso item.VMVCode(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting) <> 0 Then
                                Dim vmvCode As Integer = item.VMVCode(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                ' Decides whether the analyzer code, quality, comment and ERC
                                ' columns can be edited. The value and op mode columns are always
                                ' read-only.
                                Dim editable As Boolean = item.PIDIsDBIO(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting) OrElse item.AEREditPID <> 0
                                Dim duration As AERReportDefs.AERTable3Enum = item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                Dim readingType As AERReportDefs.AERTable7Enum = item.ReadingType(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                ' When the item's duration differs from the report interval, each
                                ' header gets an extra line naming the duration, placed before the
                                ' column's label.
                                Dim sameDuration As Boolean = reportInterval = duration
                                Dim headerText As String

                                'Value column
                                columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.Value.ToString())
                                column = New Xceed.Grid.Column(columnName, GetType(Lantarel.Common.General.TermiteDecimalMC)) With {.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right, .ReadOnly = True, _
                                    .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.Value, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                GridControl1.Columns.Add(column)
                                With headerRow.Cells(column.Index)
                                    ' For code 42 with one station and a matching duration, the
                                    ' header has three lines: "42", the code's description, and
                                    ' "Value". With several stations, an unpadded station id line
                                    ' is added on top.
                                    headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                    If sameDuration Then
                                        headerText &= "Value"
                                    Else
                                        headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "Value"
                                    End If
                                    If Not singleStation Then
                                        headerText = stationId.ToString() & vbCrLf & headerText
                                    End If
                                    .Value = headerText
                                    .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                End With

                                'Analyzer data code column
                                columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.AnalyzerDataCode.ToString())
                                ' Analyzer codes are picked through the table 6 drop-down editor.
                                ' The column is editable only when the item is editable.
                                column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = Not editable, .CellEditorManager = mT6GridEditor, _
                                    .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.AnalyzerDataCode, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                GridControl1.Columns.Add(column)
                                With headerRow.Cells(column.Index)
                                    headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                    If sameDuration Then
                                        headerText &= "Analyzer Code"
                                    Else
                                        headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "Analyzer Code"
                                    End If
                                    If Not singleStation Then
                                        headerText = stationId.ToString() & vbCrLf & headerText
                                    End If
                                    .Value = headerText
                                    .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                End With

                                'Operating mode column
                                columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.OpMode.ToString())
                                ' Op mode is always shown read-only, so no edit handlers are
                                ' attached to it.
                                column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = True, _
                                    .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.OpMode, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                GridControl1.Columns.Add(column)
                                With headerRow.Cells(column.Index)
                                    headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                    If sameDuration Then
                                        headerText &= "Op Mode"
                                    Else
                                        headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "Op Mode"
                                    End If
                                    If Not singleStation Then
                                        headerText = stationId.ToString() & vbCrLf & headerText
                                    End If
                                    .Value = headerText
                                    .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                End With

                                'Data quality column
                                columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.DataQuality.ToString())
                                ' Data quality flags are picked through the table 10 drop-down
                                ' editor. The column is editable only when the item is editable.
                                column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = Not editable, .CellEditorManager = mT10GridEditor, _
                                    .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.DataQuality, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                GridControl1.Columns.Add(column)
                                With headerRow.Cells(column.Index)
                                    headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                    If sameDuration Then
                                        headerText &= "Quality"
                                    Else
                                        headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "Quality"
                                    End If
                                    If Not singleStation Then
                                        headerText = stationId.ToString() & vbCrLf & headerText
                                    End If
                                    .Value = headerText
                                    .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                End With

                                'Comment column
                                If editable OrElse item.DowntimePID <> 0 Then
                                    columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.Comment.ToString())
                                    column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = Not editable, .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left, _
                                        .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.Comment, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                    GridControl1.Columns.Add(column)
                                    With headerRow.Cells(column.Index)
                                        headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                        If sameDuration Then
                                            headerText &= "Comment"
                                        Else
                                            headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "Comment"
                                        End If
                                        If Not singleStation Then
                                            headerText = stationId.ToString() & vbCrLf & headerText
                                        End If
                                        .Value = headerText
                                        .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                    End With
                                End If

                                'ERC call reference column
                                If item.ExceedancePID <> 0 Then
                                    columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, vmvCode, duration.ToString(), readingType.ToString(), VMVModifierEnum.ERCCallReference.ToString())
                                    ' The column holds Integer values, so ChangingERC receives a
                                    ' number rather than text.
                                    column = New Xceed.Grid.Column(columnName, GetType(Integer)) With {.ReadOnly = Not editable, .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right, _
                                        .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.ERCCallReference, AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)}
                                    GridControl1.Columns.Add(column)
                                    With headerRow.Cells(column.Index)
                                        headerText = vmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(vmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf
                                        If sameDuration Then
                                            headerText &= "ERC Call"
                                        Else
                                            headerText = headerText & AERReportDefs.Table3EnumToString(item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)) & vbCrLf & "ERC Call"
                                        End If
                                        If Not singleStation Then
                                            headerText = stationId.ToString() & vbCrLf & headerText
                                        End If
                                        .Value = headerText
                                        .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                    End With
                                End If
                            End If

                            'Availability columns
                            If item.ReportsAvailability AndAlso item.Interval(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting) = reportInterval Then
                                Dim availVmvCode As Integer = item.VMVCode(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                pid = item.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                Dim availIsDBIO As Boolean = item.PIDIsDBIO(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                Dim availDuration As AERReportDefs.AERTable3Enum = item.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                Dim availReadingType As AERReportDefs.AERTable7Enum = item.ReadingType(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                Dim availHeaderText As String

                                columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, availVmvCode, availDuration.ToString(), availReadingType.ToString(), VMVModifierEnum.Value.ToString())
                                ' In the row loop this column reads data.Availability, which is
                                ' keyed by the item's interval PID. Every row therefore shows the
                                ' same value.
                                column = New Xceed.Grid.Column(columnName, GetType(Lantarel.Common.General.TermiteDecimalMC)) With {.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right, .ReadOnly = True, _
                                    .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.Value, AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)}
                                GridControl1.Columns.Add(column)
                                With headerRow.Cells(column.Index)
                                    availHeaderText = availVmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(availVmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf & "Value"
                                    If Not singleStation Then
                                        availHeaderText = stationId.ToString() & vbCrLf & availHeaderText
                                    End If
                                    .Value = availHeaderText
                                    .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                End With

                                ' This comment column is always editable. Its tag uses the
                                ' availability source, so when rows are filled the comment text is
                                ' read from the PIDData series of the availability PID.
                                If availIsDBIO Then
                                    columnName = String.Format(MCONST_RDCOLUMN_VMVDATA, stationId, availVmvCode, availDuration.ToString(), availReadingType.ToString(), VMVModifierEnum.Comment.ToString())
                                    column = New Xceed.Grid.Column(columnName, GetType(String)) With {.ReadOnly = False, .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left, _
                                        .Tag = New ColumnTag(ColumnCategoryEnum.VMVData, station.StationStatusDefinition, item, VMVModifierEnum.Comment, AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)}
                                    GridControl1.Columns.Add(column)
                                    With headerRow.Cells(column.Index)
                                        availHeaderText = availVmvCode.ToString() & vbCrLf & AERReportDefs.UserFriendlyVMVCodeDescription(CType(availVmvCode, AERReportDefs.AERTable2VMVEnum)) & vbCrLf & "Comment"
                                        If Not singleStation Then
                                            availHeaderText = stationId.ToString() & vbCrLf & availHeaderText
                                        End If
                                        .Value = availHeaderText
                                        .HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                                    End With
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' Sized after every column has been added, so the fitted height covers the tallest
            ' multi-line header.
            headerRow.Height = headerRow.GetFittedHeight(CType(2, Xceed.Grid.AutoHeightMode))

            ' Declared outside the column loop. For the time column only Duration is set, to
            ' CompleteOn, which gives that cell a white background; the other fields keep their
            ' earlier values, which the time column never reads.
            Dim opStatus As AERDataImport.AERData.IntervalOperationalStatus
            ' The end time is excluded. For example, with a 60-minute interval, a start at 00:00
            ' and an end at 03:00 give rows for 00:00, 01:00 and 02:00. A start at or after the
            ' end gives no rows.
            Do While currentTime < reportEnd
                Dim newRow As Xceed.Grid.DataRow = GridControl1.DataRows.AddNew()
                For Each column In GridControl1.Columns
                    Dim colTag As ColumnTag = CType(column.Tag, ColumnTag)
                    If colTag.ColumnType <> ColumnCategoryEnum.TStamp Then
                        ' Looked up through the StationID of the column's Configuration: the
                        ' status definition for status columns and the report item for data
                        ' columns. The lookup assumes flagging data exists for that station and
                        ' the report interval.
                        opStatus = data.IntervalOperationFlagging(colTag.Configuration.StationID)(reportInterval).GetValue(currentTime)
                    Else
                        opStatus.Duration = AERDataImport.AERData.IntervalOperationDurationEnum.CompleteOn
                    End If
                    Dim cellColor As Color = Color.White
                    ' The light gray background is more than display: IsStationOffline reads it
                    ' back to refuse edits in intervals where the station was off.
                    If opStatus.Duration = AERDataImport.AERData.IntervalOperationDurationEnum.Off Then
                        cellColor = Color.LightGray
                    End If
                    Select Case colTag.ColumnType
                        Case ColumnCategoryEnum.TStamp
                            ' Stored as text in the current culture's date format, not as a
                            ' DateTime.
                            newRow.Cells(column.Index).Value = currentTime.ToString()
                        Case ColumnCategoryEnum.OpStatus
                            ' PartialOn shows "Partial", Off shows "Down", and any other duration
                            ' shows an empty cell. The online row filter relies on the exact text
                            ' "Down".
                            Dim status As String = ""
                            Select Case opStatus.Duration
                                Case AERDataImport.AERData.IntervalOperationDurationEnum.PartialOn
                                    status = "Partial"
                                Case AERDataImport.AERData.IntervalOperationDurationEnum.Off
                                    status = "Down"
                            End Select
                            With newRow.Cells(column.Index)
                                .BackColor = cellColor
                                .Value = status
                            End With
                        Case ColumnCategoryEnum.VMVData
                            Select Case colTag.VMVSubType
                                Case VMVModifierEnum.Value
                                    Dim pointValue As Lantarel.Common.General.TermiteDecimalMC = Nothing
                                    ' For interval columns the value comes from the PID's series
                                    ' at this row's time. For availability columns it comes from
                                    ' the per-PID availability value, looked up by the interval
                                    ' PID.
                                    Dim valuePid As Integer = colTag.Configuration.PID(colTag.ConfigSource)
                                    If colTag.ConfigSource = AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting Then
                                        pointValue = data.PIDData(valuePid).GetVMC_DecimalMC(currentTime)
                                    Else
                                        valuePid = colTag.Configuration.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                        pointValue = data.Availability(valuePid)
                                    End If
                                    With newRow.Cells(column.Index)
                                        .BackColor = cellColor
                                        .Value = pointValue
                                    End With

                                Case VMVModifierEnum.AnalyzerDataCode
                                    ' The code is settled in this order: the code converted from
                                    ' the value's MC; a code stored on the data point, unless the
                                    ' MC already gave UOL; for substituted data, the MC of the
                                    ' item's MC PID; PAR when the interval was partly on; COM
                                    ' inside the COM window. If none applies, the cell is left
                                    ' blank.
                                    Dim codePid As Integer = colTag.Configuration.PID(colTag.ConfigSource)
                                    Dim codeValue As Lantarel.Common.General.TermiteDecimalMC = data.PIDData(codePid).GetVMC_DecimalMC(currentTime)
                                    Dim analyzerCode As System.Nullable(Of AERReportDefs.AERTable6Enum) = PCMCConversions.MCToAERTable6Enum(codeValue.MC)
                                    Dim codePoint As AERDataImport.DataPointBasic_AERData = Nothing
                                    ' The stored point comes from the edit PID's series when that
                                    ' PID is set and loaded, otherwise from the value PID's
                                    ' series. Whichever point is found is put in the cell Tag,
                                    ' even if it adds no code, and this is what lets the cell be
                                    ' edited.
                                    Dim codeEditPid As Integer = colTag.Configuration.AEREditPID
                                    If codeEditPid <> 0 AndAlso data.DataPointData.ContainsKey(codeEditPid) Then
                                        codePoint = data.DataPointData(codeEditPid).GetValue(currentTime)
                                    ElseIf data.DataPointData.ContainsKey(codePid) Then
                                        codePoint = data.DataPointData(codePid).GetValue(currentTime)
                                    End If
                                    If Not analyzerCode.HasValue OrElse analyzerCode.Value <> AERReportDefs.AERTable6Enum.UOL Then
                                        ' A stored field counts only when its bit is set in
                                        ' XValueAERFlagging. Otherwise the point's field is
                                        ' ignored.
                                        If codePoint IsNot Nothing AndAlso (codePoint.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.AnalyzerCode) <> 0 Then
                                            Dim storedCode As String = codePoint(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.AnalyzerCode)
                                            ' IsDefined with a string matches enum member names
                                            ' exactly, including case. Unrecognized stored text is
                                            ' ignored, and a stored PAR is also ignored, so PAR
                                            ' can only come from the partial-on rule below.
                                            If [Enum].IsDefined(GetType(AERReportDefs.AERTable6Enum), storedCode) Then
                                                Dim parsedCode As AERReportDefs.AERTable6Enum = CType([Enum].Parse(GetType(AERReportDefs.AERTable6Enum), storedCode), AERReportDefs.AERTable6Enum)
                                                If parsedCode <> AERReportDefs.AERTable6Enum.PAR Then
                                                    analyzerCode = parsedCode
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' This step is reached only when neither the MC nor the stored
                                    ' field gave a code, and only for MC values marked as
                                    ' substituted. The item's MC PID, if set, then supplies the
                                    ' code.
                                    If Not analyzerCode.HasValue AndAlso Lantarel.Common.General.MCFunctions.IsMonitorCodeSubstitutedData(codeValue.MC) Then
                                        codePid = colTag.Configuration.MCPID(colTag.ConfigSource)
                                        If codePid <> 0 Then
                                            codeValue = data.PIDData(codePid).GetVMC_DecimalMC(currentTime)
                                            analyzerCode = PCMCConversions.MCToAERTable6Enum(codeValue.MC)
                                        End If
                                    End If
                                    If Not analyzerCode.HasValue Then
                                        codePid = colTag.StatusConfig.PID(colTag.ConfigSource)
                                        If opStatus.Duration = AERDataImport.AERData.IntervalOperationDurationEnum.PartialOn Then
                                            analyzerCode = AERReportDefs.AERTable6Enum.PAR
                                        End If
                                    End If
                                    If Not analyzerCode.HasValue Then
                                        ' An unset start date becomes DateTime.MaxValue, so the
                                        ' window never matches. An unset end date also becomes
                                        ' MaxValue, so a set start with no end gives a window with
                                        ' no end. The same rule applies to the OTP, CTP and PCP
                                        ' windows below.
                                        If currentTime >= colTag.Configuration.COMStartDateTime.GetValueOrDefault(DateTime.MaxValue) AndAlso currentTime <= colTag.Configuration.COMEndDateTime.GetValueOrDefault(DateTime.MaxValue) Then
                                            analyzerCode = AERReportDefs.AERTable6Enum.COM
                                        End If
                                    End If
                                    With newRow.Cells(column.Index)
                                        .BackColor = cellColor
                                        .Tag = codePoint
                                        If Not analyzerCode.HasValue Then
                                            .Value = ""
                                        Else
                                            .Value = analyzerCode.Value.ToString()
                                        End If
                                    End With

                                ' Outside Off intervals, a PC with no table 8 equivalent shows
                                ' NOP. In Off intervals the raw conversion is kept, which can
                                ' leave the cell blank.
                                Case VMVModifierEnum.OpMode
                                    colTag.StatusConfig.PID(colTag.ConfigSource)
                                    Dim opMode As System.Nullable(Of AERReportDefs.AERTable8Enum) = PCMCConversions.PCToAERTable8Enum(opStatus.PC)
                                    If opStatus.Duration <> AERDataImport.AERData.IntervalOperationDurationEnum.Off Then
                                        opMode = PCMCConversions.PCToAERTable8Enum(opStatus.PC)
                                        If Not opMode.HasValue Then
                                            opMode = AERReportDefs.AERTable8Enum.NOP
                                        End If
                                    End If
                                    With newRow.Cells(column.Index)
                                        .BackColor = cellColor
                                        If Not opMode.HasValue Then
                                            .Value = ""
                                        Else
                                            .Value = opMode.Value.ToString()
                                        End If
                                    End With

                                Case VMVModifierEnum.DataQuality
                                    ' When the MC is down the cell stays blank. The stored point
                                    ' is still found first and put in the cell Tag, so such a cell
                                    ' can be edited unless its interval is grayed out.
                                    Dim qualityPid As Integer = colTag.Configuration.PID(colTag.ConfigSource)
                                    Dim qualityValue As Lantarel.Common.General.TermiteDecimalMC = data.PIDData(qualityPid).GetVMC_DecimalMC(currentTime)
                                    Dim qualityFlag As System.Nullable(Of AERReportDefs.AERTable10Enum) = Nothing
                                    Dim qualityPoint As AERDataImport.DataPointBasic_AERData = Nothing
                                    Dim qualityEditPid As Integer = colTag.Configuration.AEREditPID
                                    ' The point is looked up the same way as for the analyzer
                                    ' code: the edit PID's series when that PID is set and loaded,
                                    ' otherwise the value PID's series.
                                    If qualityEditPid <> 0 AndAlso data.DataPointData.ContainsKey(qualityEditPid) Then
                                        qualityPoint = data.DataPointData(qualityEditPid).GetValue(currentTime)
                                    ElseIf data.DataPointData.ContainsKey(qualityPid) Then
                                        qualityPoint = data.DataPointData(qualityPid).GetValue(currentTime)
                                    End If
                                    If Not Lantarel.Common.General.MCFunctions.IsMonitorCodeDown(qualityValue.MC) Then
                                        If qualityPoint IsNot Nothing AndAlso (qualityPoint.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.DataQualityFlag) <> 0 Then
                                            Dim storedFlag As String = qualityPoint(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.DataQualityFlag)
                                            If [Enum].IsDefined(GetType(AERReportDefs.AERTable10Enum), storedFlag) Then
                                                Dim parsedFlag As AERReportDefs.AERTable10Enum = CType([Enum].Parse(GetType(AERReportDefs.AERTable10Enum), storedFlag), AERReportDefs.AERTable10Enum)
                                                ' For good, unsubstituted data, a stored MDA and the
                                                ' flags QAA and FPT are ignored. Any other
                                                ' stored flag is kept. For data that is not good,
                                                ' any stored flag is kept.
                                                If Lantarel.Common.General.MCFunctions.IsMCGoodAndNotSubstituted(qualityValue.MC) Then
                                                    If parsedFlag <> AERReportDefs.AERTable10Enum.MDA AndAlso parsedFlag <> AERReportDefs.AERTable10Enum.QAA AndAlso parsedFlag <> AERReportDefs.AERTable10Enum.FPT Then
                                                        qualityFlag = parsedFlag
                                                    End If
                                                Else
                                                    qualityFlag = parsedFlag
                                                End If
                                            End If
                                        End If
                                        ' With no usable stored flag, data that is neither down
                                        ' nor good-and-unsubstituted is flagged by its downtime
                                        ' setup. Without a downtime PID it gets MDA. With one it
                                        ' gets QAA, unless a non-excludable downtime occurrence is
                                        ' recorded at exactly this interval's start time, which
                                        ' gives MDA.
                                        If Not qualityFlag.HasValue AndAlso Not Lantarel.Common.General.MCFunctions.IsMonitorCodeDown(qualityValue.MC) AndAlso Not Lantarel.Common.General.MCFunctions.IsMCGoodAndNotSubstituted(qualityValue.MC) Then
                                            qualityPid = colTag.Configuration.DowntimePID
                                            If qualityPid = 0 Then
                                                qualityFlag = AERReportDefs.AERTable10Enum.MDA
                                            Else
                                                qualityFlag = AERReportDefs.AERTable10Enum.QAA
                                                ' Occurrences are found only by an exact time key
                                                ' equal to the row's start time. An occurrence
                                                ' recorded at any other time within the interval is
                                                ' not seen.
                                                If data.OccurrenceData.ContainsKey(qualityPid) AndAlso data.OccurrenceData(qualityPid).ContainsKey(currentTime) Then
                                                    Dim downtime As Lantarel.Common.CedarAxBridge.OccurrenceRecordWrapper = data.OccurrenceData(qualityPid)(currentTime)
                                                    If downtime IsNot Nothing AndAlso Not downtime.Excludable Then
                                                        qualityFlag = AERReportDefs.AERTable10Enum.MDA
                                                    End If
                                                End If
                                            End If
                                        End If
                                        With colTag.Configuration
                                            If Not qualityFlag.HasValue Then
                                                ' When windows overlap, OTP takes priority over CTP
                                                ' and CTP over PCP. A window counts as matched when
                                                ' the row time is on or between its start and end.
                                                If currentTime >= .OTPStartDateTime.GetValueOrDefault(DateTime.MaxValue) AndAlso currentTime <= .OTPEndDateTime.GetValueOrDefault(DateTime.MaxValue) Then
                                                    qualityFlag = AERReportDefs.AERTable10Enum.OTP
                                                ElseIf currentTime >= .CTPStartDateTime.GetValueOrDefault(DateTime.MaxValue) AndAlso currentTime <= .CTPEndDateTime.GetValueOrDefault(DateTime.MaxValue) Then
                                                    qualityFlag = AERReportDefs.AERTable10Enum.CTP
                                                ElseIf currentTime >= .PCPStartDateTime.GetValueOrDefault(DateTime.MaxValue) AndAlso currentTime <= .PCPEndDateTime.GetValueOrDefault(DateTime.MaxValue) Then
                                                    qualityFlag = AERReportDefs.AERTable10Enum.PCP
                                                End If
                                            End If
                                            ' This runs even when the flag came from the data
                                            ' point. Inside the PCP window, an MDA flag is
                                            ' always replaced by PCP. A blank flag compares as
                                            ' Nothing and is left unchanged.
                                            If qualityFlag = AERReportDefs.AERTable10Enum.MDA AndAlso currentTime >= .PCPStartDateTime.GetValueOrDefault(DateTime.MaxValue) AndAlso currentTime <= .PCPEndDateTime.GetValueOrDefault(DateTime.MaxValue) Then
                                                qualityFlag = AERReportDefs.AERTable10Enum.PCP
                                            End If
                                        End With
                                    End If
                                    With newRow.Cells(column.Index)
                                        .BackColor = cellColor
                                        .Tag = qualityPoint
                                        If Not qualityFlag.HasValue Then
                                            .Value = ""
                                        Else
                                            .Value = qualityFlag.Value.ToString()
                                        End If
                                    End With

                                ' Comment text is settled in this order, each later source
                                ' overriding the earlier ones: downtime action text; exceedance
                                ' action text when it is not numeric (numeric text is shown in the
                                ' ERC column instead); a non-empty stored comment; and, only if
                                ' all of these left it empty, a fixed description for substituted
                                ' MC values. Down MC values give a blank cell with no point in the
                                ' Tag, so they cannot be edited.
                                Case VMVModifierEnum.Comment
                                    Dim commentPid As Integer = colTag.Configuration.PID(colTag.ConfigSource)
                                    Dim commentValue As Lantarel.Common.General.TermiteDecimalMC = data.PIDData(commentPid).GetVMC_DecimalMC(currentTime)
                                    Dim commentText As String = ""
                                    Dim commentPoint As AERDataImport.DataPointBasic_AERData = Nothing
                                    Dim commentEditPid As Integer = colTag.Configuration.AEREditPID
                                    If Not Lantarel.Common.General.MCFunctions.IsMonitorCodeDown(commentValue.MC) Then
                                        Dim occurrencePid As Integer = colTag.Configuration.DowntimePID
                                        If occurrencePid <> 0 AndAlso data.OccurrenceData.ContainsKey(occurrencePid) AndAlso data.OccurrenceData(occurrencePid).ContainsKey(currentTime) Then
                                            Dim downtime As Lantarel.Common.CedarAxBridge.OccurrenceRecordWrapper = data.OccurrenceData(occurrencePid)(currentTime)
                                            If downtime IsNot Nothing Then
                                                commentText = downtime.ActionText
                                            End If
                                        End If
                                        occurrencePid = colTag.Configuration.ExceedancePID
                                        If occurrencePid <> 0 AndAlso data.OccurrenceData.ContainsKey(occurrencePid) AndAlso data.OccurrenceData(occurrencePid).ContainsKey(currentTime) Then
                                            Dim exceedance As Lantarel.Common.CedarAxBridge.OccurrenceRecordWrapper = data.OccurrenceData(occurrencePid)(currentTime)
                                            If exceedance IsNot Nothing AndAlso Not IsNumeric(exceedance.ActionText) Then
                                                commentText = exceedance.ActionText
                                            End If
                                        End If
                                        ' Unlike the analyzer code and quality columns, there is
                                        ' no fallback here: when an edit PID is set, only its
                                        ' series is searched, even if it is not loaded.
                                        If commentEditPid <> 0 Then
                                            commentPid = commentEditPid
                                        End If
                                        If data.DataPointData.ContainsKey(commentPid) Then
                                            commentPoint = data.DataPointData(commentPid).GetValue(currentTime)
                                            If commentPoint IsNot Nothing AndAlso (commentPoint.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) <> 0 Then
                                                Dim storedComment As String = commentPoint(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment)
                                                If Not String.IsNullOrEmpty(storedComment) Then
                                                    commentText = storedComment
                                                End If
                                            End If
                                        End If
                                        If String.IsNullOrEmpty(commentText) And Lantarel.Common.General.MCFunctions.IsMonitorCodeSubstitutedData(commentValue.MC) Then
                                            ' Only the substitution codes listed here have fixed
                                            ' text. Any other substituted MC leaves the comment
                                            ' blank.
                                            Select Case CInt(commentValue.MC)
                                                Case Lantarel.Common.General.MCFunctions.MCEnum.MC_Substitute_AvgHBHA
                                                    commentText = "Method 1 Substitution - Average of Hour Before/Hour After"
                                                Case Lantarel.Common.General.MCFunctions.MCEnum.MC_Substitute_AvgXHrsBA
                                                    commentText = "Method 2 Substitution - Average of 24 Hours Before/24 Hours After"
                                                Case Lantarel.Common.General.MCFunctions.MCEnum.MC_Substitute_Other, Lantarel.Common.General.MCFunctions.MCEnum.MC_Substitute_Manual
                                                    commentText = "Method 4 Substitution - Department Authorized Substitution"
                                            End Select
                                        End If
                                    End If
                                    With newRow.Cells(column.Index)
                                        .Tag = commentPoint
                                        .BackColor = cellColor
                                        .Value = commentText
                                    End With

                                Case VMVModifierEnum.ERCCallReference
                                    ' The ERC number comes from the exceedance occurrence at this
                                    ' row's time when its action text is numeric. A numeric stored
                                    ' ERC field on the data point overrides it. CInt rounds
                                    ' numeric text that has a fraction, so "12.6" becomes 13.
                                    Dim ercPid As Integer = colTag.Configuration.PID(colTag.ConfigSource)
                                    Dim ercValue As Lantarel.Common.General.TermiteDecimalMC = data.PIDData(ercPid).GetVMC_DecimalMC(currentTime)
                                    Dim ercNumber As System.Nullable(Of Integer) = Nothing
                                    Dim ercPoint As AERDataImport.DataPointBasic_AERData = Nothing
                                    Dim ercEditPid As Integer = colTag.Configuration.AEREditPID
                                    If Not Lantarel.Common.General.MCFunctions.IsMonitorCodeDown(ercValue.MC) Then
                                        Dim exceedancePid As Integer = colTag.Configuration.ExceedancePID
                                        If data.OccurrenceData.ContainsKey(exceedancePid) AndAlso data.OccurrenceData(exceedancePid).ContainsKey(currentTime) Then
                                            Dim exceedance As Lantarel.Common.CedarAxBridge.OccurrenceRecordWrapper = data.OccurrenceData(exceedancePid)(currentTime)
                                            If exceedance IsNot Nothing AndAlso IsNumeric(exceedance.ActionText) Then
                                                ercNumber = CInt(exceedance.ActionText)
                                            End If
                                        End If
                                        ' As with comments, a set edit PID replaces the value PID
                                        ' for the point lookup, with no fallback to the value
                                        ' PID's series.
                                        If ercEditPid <> 0 Then
                                            ercPid = ercEditPid
                                        End If
                                        If data.DataPointData.ContainsKey(ercPid) Then
                                            ercPoint = data.DataPointData(ercPid).GetValue(currentTime)
                                            If ercPoint IsNot Nothing AndAlso (ercPoint.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.ERCCallReference) <> 0 Then
                                                Dim storedErc As String = ercPoint(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.ERCCallReference)
                                                If IsNumeric(storedErc) Then
                                                    ercNumber = CInt(storedErc)
                                                End If
                                            End If
                                        End If
                                    End If
                                    With newRow.Cells(column.Index)
                                        .Tag = ercPoint
                                        .BackColor = cellColor
                                        ' When no number was found the cell value is Nothing,
                                        ' which shows as blank in this Integer column.
                                        .Value = ercNumber
                                    End With
                            End Select
                    End Select
                Next
                ' Commits the row to the grid once every column has its value.
                newRow.EndEdit()
                ' Monthly and quarterly minute counts are taken again for the period that starts
                ' at each row, so every row advances by its own period's length.
                If reportInterval = AERReportDefs.AERTable3Enum.MON_1 OrElse reportInterval = AERReportDefs.AERTable3Enum.QTR_1 Then
                    intervalMinutes = AERReportDefs.Table3EnumMinuteInterval(reportInterval, False, currentTime)
                End If
                ' Each row moves forward by the current period's minute count, so monthly rows
                ' start on successive period boundaries.
                currentTime = currentTime.AddMinutes(intervalMinutes.Value)
            Loop

            ' Handlers are attached by column subtype to the row template cells of editable data
            ' columns only. Read-only columns, including every value and op mode column, never get
            ' edit handlers. The availability comment column gets the same comment handlers as
            ' interval comments.
            For Each cell As Xceed.Grid.Cell In GridControl1.DataRowTemplate.Cells
                Dim cellTag As ColumnTag = TryCast(cell.ParentColumn.Tag, ColumnTag)
                If cellTag.ColumnType = ColumnCategoryEnum.VMVData AndAlso Not cell.ParentColumn.ReadOnly Then
                    Select Case cellTag.VMVSubType
                        Case VMVModifierEnum.AnalyzerDataCode
                            AddHandler cell.EnteringEdit, AddressOf EnteringAnalyzerCodeEdit
                            AddHandler cell.ValueChanging, AddressOf ChangingAnalyzerCode
                            AddHandler cell.ValueChanged, AddressOf AnalyzerCodeChanged
                        Case VMVModifierEnum.Comment
                            AddHandler cell.EnteringEdit, AddressOf EnteringCommentEdit
                            AddHandler cell.ValueChanging, AddressOf ChangingComment
                            AddHandler cell.ValueChanged, AddressOf CommentChanged
                        Case VMVModifierEnum.DataQuality
                            AddHandler cell.EnteringEdit, AddressOf EnteringDataQualityEdit
                            AddHandler cell.ValueChanging, AddressOf ChangingDataQuality
                            AddHandler cell.ValueChanged, AddressOf DataQualityChanged
                        Case VMVModifierEnum.ERCCallReference
                            AddHandler cell.EnteringEdit, AddressOf EnteringERCEdit
                            AddHandler cell.ValueChanging, AddressOf ChangingERC
                            AddHandler cell.ValueChanged, AddressOf ERCChanged
                    End Select
                End If
            Next

            ' With several stations, "ALL" is placed first and selected, and the list is enabled.
            ' With exactly one, that station is selected and the list is locked. With none, it is
            ' simply disabled. Selecting an entry raises SelectedIndexChanged, which applies both
            ' filters to the rebuilt grid.
            If ToolStripComboBox1.Items.Count > 1 Then
                ToolStripComboBox1.Items.Insert(0, "ALL")
                ToolStripComboBox1.SelectedIndex = 0
                ToolStripComboBox1.Enabled = True
            ElseIf ToolStripComboBox1.Items.Count = 1 Then
                ToolStripComboBox1.SelectedIndex = 0
                ToolStripComboBox1.Enabled = False
            Else
                ToolStripComboBox1.Enabled = False
            End If
        End If
    End Sub

#Region "Station filter and column show/hide code"
    ''' <summary>
    ''' Both filters call the same routine, so changing either one re-applies both the station
    ''' filter and the row filter.
    ''' </summary>
    Private Sub ToolStripComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        HideOrShowColumnsAndRows()
    End Sub

    Private Sub ToolStripComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox2.SelectedIndexChanged
        HideOrShowColumnsAndRows()
    End Sub

    ''' <summary>
    ''' "ALL", or an empty selection, is not numeric, so no station is chosen and every station's
    ''' columns are shown. Otherwise status and data columns are shown only for the chosen station.
    ''' The time column is never hidden.
    ''' </summary>
    Private Sub HideOrShowColumnsAndRows()
        Dim stid As System.Nullable(Of Integer) = Nothing
        If IsNumeric(ToolStripComboBox1.Text) Then
            stid = CInt(ToolStripComboBox1.Text)
        End If
        GridControl1.SuspendLayout()
        Dim statusColumns As New List(Of Xceed.Grid.Column)
        For Each column As Xceed.Grid.Column In GridControl1.Columns
            If CType(column.Tag, ColumnTag).ColumnType = ColumnCategoryEnum.OpStatus Then
                If stid Is Nothing OrElse CType(column.Tag, ColumnTag).StatusConfig.StationID = stid.Value Then
                    column.Visible = True
                    If CType(column.Tag, ColumnTag).ColumnType = ColumnCategoryEnum.OpStatus Then
                        statusColumns.Add(column)
                    End If
                Else
                    column.Visible = False
                End If
            ElseIf CType(column.Tag, ColumnTag).ColumnType = ColumnCategoryEnum.VMVData Then
                If stid Is Nothing OrElse CType(column.Tag, ColumnTag).StatusConfig.StationID = stid.Value Then
                    column.Visible = True
                Else
                    column.Visible = False
                End If
            End If
        Next
        ' A row stays visible when at least one visible station status cell is not "Down". For
        ' example, a row where station A is Down and station B is Partial stays visible under
        ' "ALL" but is hidden when only A is selected. If there are no status columns, every row
        ' is hidden under this filter.
        If ToolStripComboBox2.Text = mFilter_OnlineIntervals Then
            For Each row As Xceed.Grid.DataRow In GridControl1.DataRows
                Dim isonline As Boolean = False
                For Each column As Xceed.Grid.Column In statusColumns
                    ' Status cells always hold strings (possibly empty), so ToString is used only
                    ' to compare the text.
                    If ((CType(row, Xceed.Grid.CellRow).Cells(column.Index).Value)).ToString <> "Down" Then
                        isonline = True
                        Exit For
                    End If
                Next
                CType(row, Xceed.Grid.Row).Visible = isonline
            Next
        Else
            For Each row As Xceed.Grid.DataRow In GridControl1.DataRows
                CType(row, Xceed.Grid.Row).Visible = True
            Next
        End If
        statusColumns.Clear()
        GridControl1.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Editing is refused in grayed-out (offline) intervals and in cells that have no stored data
    ''' point in the Tag, because an edit can only be saved by writing into such a point.
    ''' </summary>
    Private Sub EnteringCommentEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If datacell IsNot Nothing Then
            If IsStationOffline(datacell) Then
                MsgBox("Editing offline data is not supported.", MsgBoxStyle.Information, Application.ProductName)
                e.Cancel = True
            Else
                Dim datapointbasic As AERDataImport.DataPointBasic_AERData = TryCast(datacell.Tag, AERDataImport.DataPointBasic_AERData)
                If datapointbasic Is Nothing Then
                    MsgBox("Unable to save comment edits on data not already in the database.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before the new value is accepted. Cancelling keeps the old text. A 71-character comment
    ''' is refused, while Nothing counts as an empty comment and is allowed.
    ''' </summary>
    Private Sub ChangingComment(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not e.NewValue Is Nothing Then
                svalue = e.NewValue.ToString
            End If
            If svalue.Length > 70 Then
                MsgBox("Max comment length of 70 characters has been exceeded", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a change is accepted, the text is written into the Comment field of the cell's data
    ''' point and the point is recorded as pending. Nothing goes to storage until the edits are
    ''' saved.
    ''' </summary>
    Private Sub CommentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim datacell As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not datacell.Value Is Nothing Then
                svalue = datacell.Value.ToString
            End If
            Dim datapointbasic As AERDataImport.DataPointBasic_AERData = CType(datacell.Tag, AERDataImport.DataPointBasic_AERData)
            If datapointbasic IsNot Nothing Then
                Dim tag As ColumnTag = CType(datacell.ParentColumn.Tag, ColumnTag)
                If tag IsNot Nothing Then
                    datapointbasic.XValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) = svalue
                    ' Later edits to the same point, in any column, keep the entry recorded first,
                    ' so the point is saved once using that first column's PID and table.
                    If Not mUnsavedEdits.ContainsKey(datapointbasic) Then
                        mUnsavedEdits.Add(datapointbasic, tag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same checks as for comment edits: edits are refused in offline intervals and in cells with
    ''' no stored data point.
    ''' </summary>
    Private Sub EnteringAnalyzerCodeEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If datacell IsNot Nothing Then
            If IsStationOffline(datacell) Then
                MsgBox("Editing offline data is not supported.", MsgBoxStyle.Information, Application.ProductName)
                e.Cancel = True
            Else
                Dim datapointbasic As AERDataImport.DataPointBasic_AERData = TryCast(datacell.Tag, AERDataImport.DataPointBasic_AERData)
                If datapointbasic Is Nothing Then
                    MsgBox("Unable to save Analyzer Data Code edits on data not already in the database.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty value is accepted and clears the code. Any other value has to match a table 6
    ''' member name exactly, including case, or the change is refused.
    ''' </summary>
    Private Sub ChangingAnalyzerCode(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not e.NewValue Is Nothing Then
                svalue = e.NewValue.ToString
            End If
            If Not String.IsNullOrEmpty(svalue) Then
                If [Enum].IsDefined(GetType(AERReportDefs.AERTable6Enum), svalue) = False Then
                    MsgBox(String.Format("{0} is not a recognized Analyzer Data Code.", svalue), MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the accepted code, or an empty string, into the point's AnalyzerCode field and
    ''' records the point as pending.
    ''' </summary>
    Private Sub AnalyzerCodeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim datacell As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not datacell.Value Is Nothing Then
                svalue = datacell.Value.ToString
            End If
            Dim datapointbasic As AERDataImport.DataPointBasic_AERData = CType(datacell.Tag, AERDataImport.DataPointBasic_AERData)
            If datapointbasic IsNot Nothing Then
                Dim tag As ColumnTag = CType(datacell.ParentColumn.Tag, ColumnTag)
                If tag IsNot Nothing Then
                    datapointbasic.XValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.AnalyzerCode) = svalue
                    If Not mUnsavedEdits.ContainsKey(datapointbasic) Then
                        mUnsavedEdits.Add(datapointbasic, tag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same checks as for the other editable columns: offline intervals and cells with no stored
    ''' point cannot be edited.
    ''' </summary>
    Private Sub EnteringDataQualityEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If datacell IsNot Nothing Then
            If IsStationOffline(datacell) Then
                MsgBox("Editing offline data is not supported.", MsgBoxStyle.Information, Application.ProductName)
                e.Cancel = True
            Else
                Dim datapointbasic As AERDataImport.DataPointBasic_AERData = TryCast(datacell.Tag, AERDataImport.DataPointBasic_AERData)
                If datapointbasic Is Nothing Then
                    MsgBox("Unable to save Data Quality edits on data not already in the database.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty value is accepted and clears the flag. Any other value has to be an exact table 10
    ''' member name, or the change is refused.
    ''' </summary>
    Private Sub ChangingDataQuality(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not e.NewValue Is Nothing Then
                svalue = e.NewValue.ToString
            End If
            If Not String.IsNullOrEmpty(svalue) Then
                If [Enum].IsDefined(GetType(AERReportDefs.AERTable10Enum), svalue) = False Then
                    MsgBox(String.Format("{0} is not a valid Data Quality Flag.", svalue), MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the accepted flag, or an empty string, into the point's DataQualityFlag field and
    ''' records the point as pending.
    ''' </summary>
    Private Sub DataQualityChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim datacell As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not datacell.Value Is Nothing Then
                svalue = datacell.Value.ToString
            End If
            Dim datapointbasic As AERDataImport.DataPointBasic_AERData = CType(datacell.Tag, AERDataImport.DataPointBasic_AERData)
            If datapointbasic IsNot Nothing Then
                Dim tag As ColumnTag = CType(datacell.ParentColumn.Tag, ColumnTag)
                If tag IsNot Nothing Then
                    datapointbasic.XValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.DataQualityFlag) = svalue
                    If Not mUnsavedEdits.ContainsKey(datapointbasic) Then
                        mUnsavedEdits.Add(datapointbasic, tag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same checks as for the other editable columns: offline intervals and cells with no stored
    ''' point cannot be edited.
    ''' </summary>
    Private Sub EnteringERCEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If datacell IsNot Nothing Then
            If IsStationOffline(datacell) Then
                MsgBox("Editing offline data is not supported.", MsgBoxStyle.Information, Application.ProductName)
                e.Cancel = True
            Else
                Dim datapointbasic As AERDataImport.DataPointBasic_AERData = TryCast(datacell.Tag, AERDataImport.DataPointBasic_AERData)
                If datapointbasic Is Nothing Then
                    MsgBox("Unable to save ERC edits on data not already in the database.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The ERC column holds Integer values. Nothing is allowed and clears the number. Values from 0
    ''' to 999999 inclusive are accepted, so 1000000 or -1 is refused.
    ''' </summary>
    Private Sub ChangingERC(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        Dim datacell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        Dim erc As System.Nullable(Of Integer) = Nothing
        If datacell IsNot Nothing Then
            If Not e.NewValue Is Nothing Then
                erc = CType(e.NewValue, System.Nullable(Of Integer))
            End If
            If Not erc Is Nothing Then
                If erc.Value < 0 OrElse erc.Value > 999999 Then
                    MsgBox(String.Format("{0} is not a valid ERC Call Reference Number.", erc.Value), MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The number is stored as text in the point's ERCCallReference field; a cleared cell stores an
    ''' empty string.
    ''' </summary>
    Private Sub ERCChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim datacell As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
        Dim svalue As String = ""
        If datacell IsNot Nothing Then
            If Not datacell.Value Is Nothing Then
                svalue = datacell.Value.ToString
            End If
            Dim datapointbasic As AERDataImport.DataPointBasic_AERData = CType(datacell.Tag, AERDataImport.DataPointBasic_AERData)
            If datapointbasic IsNot Nothing Then
                Dim tag As ColumnTag = CType(datacell.ParentColumn.Tag, ColumnTag)
                If tag IsNot Nothing Then
                    datapointbasic.XValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.ERCCallReference) = svalue
                    If Not mUnsavedEdits.ContainsKey(datapointbasic) Then
                        mUnsavedEdits.Add(datapointbasic, tag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A missing cell counts as offline. Otherwise the check relies on SetData having given light
    ''' gray backgrounds to exactly the cells of intervals whose status was Off.
    ''' </summary>
    Private Function IsStationOffline(ByVal c As Xceed.Grid.DataCell) As Boolean
        If c Is Nothing Then
            Return True
        Else
            Return c.BackColor = Color.LightGray
        End If
    End Function

    ''' <summary>
    ''' Each pending point is written with the item's edit PID when one is set, otherwise the PID of
    ''' the tag's reporting source, to the short-term table when the item uses short-term data and
    ''' to the main table otherwise.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Me.Cursor = Cursors.WaitCursor
        Dim complete As Boolean = True
        Try
            For Each key As AERDataImport.DataPointBasic_AERData In mUnsavedEdits.Keys
                Dim tag As ColumnTag = mUnsavedEdits.Item(key)
                Dim tableselector As Lantarel.Common.CedarAxBridge.DIWrapper.DataPointTableEnum = Common.CedarAxBridge.DIWrapper.DataPointTableEnum.MAIN_TABLE
                Dim pid As Integer = tag.Configuration.AEREditPID
                If pid = 0 Then pid = tag.Configuration.PID(tag.ConfigSource)
                If tag.Configuration.UseShortTermData Then tableselector = Common.CedarAxBridge.DIWrapper.DataPointTableEnum.ST_TABLE
                ' The non-short-circuit And means every update is still attempted after an earlier
                ' one reports failure. Only an exception stops the loop early.
                complete = complete And mDI.UpdateDataPointXValue(key.DataPointBasic, pid, tag.Configuration.CedarIntervalDefinition(tag.ConfigSource), tableselector)
            Next
            ' The list is cleared only when every update reported success. Otherwise, or when an
            ' exception skips the clear, the pending edits remain.
            If complete Then mUnsavedEdits.Clear()
        Catch ex As Exception
            ' Any exception is reported at high severity with the code shown and the save counts
            ' as incomplete. The wait cursor is then restored and the user is told that not all
            ' edits were saved.
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.High, "AER-0067", ex.Message)
            complete = False
        End Try
        Me.Cursor = Cursors.Default
        If complete = False Then
            MsgBox("Not all edits were saved.", MsgBoxStyle.Exclamation, Application.ProductName)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' True while any edited point is still waiting to be saved. After a partly failed save, every
    ''' edit remains pending, including those that were written successfully.
    ''' </summary>
    Public ReadOnly Property HasUnsavedEdits() As Boolean Implements ControlInterfaces.IAEREditableControl.HasUnsavedEdits
        Get
            Return mUnsavedEdits IsNot Nothing AndAlso mUnsavedEdits.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the interval passed to the last SetData call, or the enum's default value before the
    ''' first call.
    ''' </summary>
    Public ReadOnly Property IntervalType() As AERReportDefs.AERTable3Enum Implements ControlInterfaces.IAEREditableControl.IntervalType
        Get
            Return mIntervalType
        End Get
    End Property

    ''' <summary>
    ''' Only raises ReloadRequested. Any reload is done by the event's handlers, and pending edits
    ''' are not touched here.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        RaiseEvent ReloadRequested(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Runs the same save routine as the save button, including its wait cursor and message boxes.
    ''' Returns True when no edits remain pending, whether they were all saved or there were none,
    ''' and False after any failure.
    ''' </summary>
    Public Function SaveEdits() As Boolean Implements ControlInterfaces.IAEREditableControl.SaveEdits
        ToolStripButton1_Click(Me, EventArgs.Empty)
        Return Not HasUnsavedEdits
    End Function
End Class
