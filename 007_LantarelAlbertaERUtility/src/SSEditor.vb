' Shows the status-code changes of each station in a grid, lets the user edit the comment on each
' change, and writes those comments back through the data-interface wrapper. SetData must run
' first: it keeps the wrapper, builds one row per change of status code, and tags each row with
' its station configuration and data point. Three row edit handlers gate, validate and record
' edits, and RowEditEnded queues the row's tag in mUnsavedEdits. Saving, from the first toolbar
' button or from SaveEdits, drains that queue and queues failed updates again, so HasUnsavedEdits
' reflects what is still unwritten.
Imports System.ComponentModel
Imports Xceed.Grid

Public Class SSEditor
    Implements ControlInterfaces.IAEREditableControl

    ''' <summary>
    ''' Travels in each row's Tag; DataPointBasic is Nothing when no stored point exists for the
    ''' row's timestamp, and RowBeginningEdit creates it on demand.
    ''' </summary>
    Friend Class RowTag
        Friend Configuration As AERConfigDefs.AERConfigItem
        Friend DataPointBasic As AERDataImport.DataPointBasic_AERData
        Friend Sub New(ByVal config As AERConfigDefs.AERConfigItem, ByVal data As AERDataImport.DataPointBasic_AERData)
            Configuration = config
            DataPointBasic = data
        End Sub
    End Class
    ''' <summary>
    ''' These names are the grid column keys, and the cells of each row are looked up by them.
    ''' </summary>
    Friend Const MCONST_SSCOLUMN_ID As String = "StationID"
    Friend Const MCONST_SSCOLUMN_TSTAMP As String = "TimeStamp"
    Friend Const MCONST_SSCOLUMN_SSCODE As String = "SSCode"
    Friend Const MCONST_SSCOLUMN_COMMENT As String = "Comment"
    Private mDI As Lantarel.Common.CedarAxBridge.DIWrapper = Nothing
    ''' <summary>
    ''' Tags of rows edited since their last successful save; RowEditEnded checks Contains first, so
    ''' a row edited several times is queued once.
    ''' </summary>
    Private mUnsavedEdits As List(Of SSEditor.RowTag)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mDI = Nothing
        mUnsavedEdits = New List(Of SSEditor.RowTag)
        ' Only the comment column is left writable; the other three are ReadOnly, so the edit
        ' handlers only ever see comment changes.
        Me.GridControl1.Clear()
        Me.GridControl1.AllowCellNavigation = True
        Me.GridControl1.SelectionMode = SelectionMode.One
        Me.GridControl1.Trimming = StringTrimming.EllipsisCharacter
        Me.GridControl1.ScrollBars = Xceed.Grid.GridScrollBars.None
        Dim hrow As New ColumnManagerRow()
        hrow.VerticalAlignment = VerticalAlignment.Top
        hrow.HorizontalAlignment = HorizontalAlignment.Center
        Me.GridControl1.FixedHeaderRows.Add(hrow)
        Dim newcol As Column = Nothing
        newcol = New Column(MCONST_SSCOLUMN_ID, GetType(System.String))
        newcol.ReadOnly = True
        Me.GridControl1.Columns.Add(newcol)
        Dim hcell As Cell = hrow.Cells(newcol.Index)
        hcell.Value = "Station ID"
        hcell.HorizontalAlignment = HorizontalAlignment.Center
        newcol = New Column(MCONST_SSCOLUMN_TSTAMP, GetType(System.String))
        newcol.ReadOnly = True
        newcol.HorizontalAlignment = HorizontalAlignment.Left
        newcol.Width = 130
        Me.GridControl1.Columns.Add(newcol)
        hcell = hrow.Cells(newcol.Index)
        hcell.Value = "Effective Start"
        hcell.HorizontalAlignment = HorizontalAlignment.Center
        newcol = New Column(MCONST_SSCOLUMN_SSCODE, GetType(System.String))
        newcol.ReadOnly = True
        Me.GridControl1.Columns.Add(newcol)
        hcell = hrow.Cells(newcol.Index)
        hcell.Value = "Status Code"
        hcell.HorizontalAlignment = HorizontalAlignment.Center
        newcol = New Column(MCONST_SSCOLUMN_COMMENT, GetType(System.String))
        newcol.HorizontalAlignment = HorizontalAlignment.Left
        Me.GridControl1.Columns.Add(newcol)
        hcell = hrow.Cells(newcol.Index)
        hcell.Value = MCONST_SSCOLUMN_COMMENT
        hcell.HorizontalAlignment = HorizontalAlignment.Center
        ' The header height is fitted only after every caption is set, so captions wrapped to the
        ' column widths stay fully visible.
        hrow.Height = hrow.GetFittedHeight(AutoHeightMode.UseColumnWidth)
    End Sub

    Public Sub SetData(ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal config As AERConfigDefs.AERApprovalConfigurationDictionary, ByVal data As AERDataImport.AERData)
        mDI = di
        ' Clearing the queue here discards any unsaved edits that belonged to the previous data
        ' set.
        mUnsavedEdits.Clear()
        Me.GridControl1.DataRows.Clear()
        For Each pConfig As AERConfigDefs.AERStationConfiguration In config.Stations
            ' A station is skipped when it has no status definition, when its interval PID is
            ' zero, or when no status data was imported for that PID.
            If pConfig.StationStatusDefinition Is Nothing Then
                Continue For
            End If
            Dim pid As Integer = pConfig.StationStatusDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
            If (pid = 0) OrElse (Not data.StationStatusPCData.ContainsKey(pid)) Then
                Continue For
            End If
            ' The summary is a SortedList, so the loop below walks timestamps in ascending order.
            Dim pcs As SortedList(Of DateTime, Lantarel.Common.General.PCFunctions.PCEnum) = AERDataImport.SummarizePCRuns(data.StationStatusPCData(pid))
            Dim prevSSCode As Nullable(Of AERReportDefs.AERTable1Enum) = Nothing
            For Each tstamp As DateTime In pcs.Keys
                Dim ssCode As Nullable(Of AERReportDefs.AERTable1Enum) = PCMCConversions.PCToAERTable1Enum(pcs(tstamp))
                ' Status values with no table mapping are shown as NOP rather than left blank.
                If ssCode Is Nothing Then
                    ssCode = AERReportDefs.AERTable1Enum.NOP
                End If
                ' A row is added only where the code differs from the previous one, e.g. A at
                ' 10:00, A at 10:05, B at 10:10 gives two rows, 10:00 A and 10:10 B. prevSSCode is
                ' reset for each station.
                If (prevSSCode Is Nothing) OrElse (prevSSCode.Value <> ssCode.Value) Then
                    Dim r As DataRow = Me.GridControl1.DataRows.AddNew()
                    Dim dbb As AERDataImport.DataPointBasic_AERData = Nothing
                    With r.Cells
                        ' The station ID is zero-padded to eight digits, e.g. 42 becomes
                        ' "00000042".
                        .Item(MCONST_SSCOLUMN_ID).Value = String.Format("{0:00000000}", pConfig.StationStatusDefinition.StationID)
                        .Item(MCONST_SSCOLUMN_SSCODE).Value = ssCode.ToString
                        ' Stored as text; RowBeginningEdit converts it back with CDate, so the
                        ' string must parse under the same culture.
                        .Item(MCONST_SSCOLUMN_TSTAMP).Value = tstamp.ToString
                        Dim lcomment As String = ""
                        If data.DataPointData.ContainsKey(pid) Then
                            ' dbb stays Nothing when there is no point at this timestamp, and the
                            ' comment is read only when the Comment flag bit is set.
                            dbb = data.DataPointData(pid).GetValue(tstamp)
                            If (dbb IsNot Nothing AndAlso (dbb.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) <> 0) Then
                                lcomment = dbb.Item(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment)
                            End If
                        End If
                        .Item(MCONST_SSCOLUMN_COMMENT).Value = lcomment
                    End With
                    r.Tag = New RowTag(pConfig.StationStatusDefinition, dbb)
                    ' The row is finished before the edit handlers are attached, so filling it
                    ' does not reach them or queue it as unsaved.
                    r.EndEdit()
                    AddHandler CType(r, CellRow).BeginningEdit, AddressOf RowBeginningEdit
                    AddHandler CType(r, CellRow).EndingEdit, AddressOf RowEndingEdit
                    AddHandler CType(r, CellRow).EditEnded, AddressOf RowEditEnded
                    prevSSCode = ssCode
                End If

            Next
        Next
        ' The ID column is shown only when more than one station is configured.
        Me.GridControl1.Columns(MCONST_SSCOLUMN_ID).Visible = config.Stations.Count > 1
    End Sub

    ''' <summary>
    ''' Cancels the edit unless the station's status PID is stored directly in the database, then
    ''' makes sure the tag holds a usable data point. It uses mDI, so SetData must have run.
    ''' </summary>
    Private Sub RowBeginningEdit(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim dr As DataRow = TryCast(sender, DataRow)
        If dr Is Nothing Then
            Return
        End If
        Dim r As RowTag = TryCast(dr.Tag, RowTag)
        If r Is Nothing Then
            Return
        End If
        If Not r.Configuration.PIDIsDBIO(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting) Then
            MsgBox(String.Format("Station {0} does not store the status indication directly to the database, comments are not editable for this station.", r.Configuration.StationID), MsgBoxStyle.Exclamation, Application.ProductName)
            e.Cancel = True
            Return
        End If
        If r.DataPointBasic Is Nothing Then
            ' A wrapper around Nothing is created first so the check below can treat a missing tag
            ' point and a missing inner point the same way.
            r.DataPointBasic = New AERDataImport.DataPointBasic_AERData(Nothing)
        End If
        If r.DataPointBasic.DataPointBasic Is Nothing Then
            ' The new point is created at the row's timestamp, parsed back from the cell text.
            Dim dpb As Lantarel.Common.CedarAxBridge.DataPointBasicWrapper = mDI.MakeDataPointBasic(CDate(dr.Cells(MCONST_SSCOLUMN_TSTAMP).Value))
            If dpb Is Nothing Then
                MsgBox("Error in creating storage for new commenting data.", MsgBoxStyle.Critical, Application.ProductName)
                e.Cancel = True
                Return
            End If
            r.DataPointBasic = New AERDataImport.DataPointBasic_AERData(dpb)
        End If
    End Sub

    ''' <summary>
    ''' Setting Cancel keeps the row in edit mode, so an over-long comment never reaches
    ''' RowEditEnded.
    ''' </summary>
    Private Sub RowEndingEdit(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim dr As DataRow = TryCast(sender, DataRow)
        If dr Is Nothing OrElse dr.Cells(MCONST_SSCOLUMN_COMMENT).Value Is Nothing Then
            Return
        End If
        If dr.Cells(MCONST_SSCOLUMN_COMMENT).Value.ToString.Length > 255 Then
            MsgBox("Station Status comment cannot exceed 255 characters.", MsgBoxStyle.Exclamation, Application.ProductName)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the cell's comment into the tagged data point and queues the tag for saving.
    ''' </summary>
    Private Sub RowEditEnded(ByVal sender As Object, ByVal e As EventArgs)
        Dim dr As DataRow = TryCast(sender, DataRow)
        If dr Is Nothing Then
            Return
        End If
        Dim r As RowTag = TryCast(dr.Tag, RowTag)
        If r Is Nothing Then
            Return
        End If
        If (r.DataPointBasic IsNot Nothing) AndAlso (r.DataPointBasic.DataPointBasic IsNot Nothing) Then
            Dim lcomment As String = ""
            If dr.Cells(MCONST_SSCOLUMN_COMMENT).Value IsNot Nothing Then
                lcomment = dr.Cells(MCONST_SSCOLUMN_COMMENT).Value.ToString
            End If
            ' An empty or Nothing cell is written as an empty string, which clears any stored
            ' comment.
            r.DataPointBasic.Item(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) = lcomment
        End If
        If Not mUnsavedEdits.Contains(r) Then
            mUnsavedEdits.Add(r)
        End If
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Me.Cursor = Cursors.WaitCursor
        Dim success As Boolean = True
        ' Each tag is removed after its update is attempted. Tags whose update failed are queued
        ' again afterwards, so they can be saved once more and still count as unsaved.
        Dim failed As New List(Of RowTag)
        ' The queue is always read from its front; RemoveAt(0) below shrinks it on every pass, so
        ' the loop ends even when every update fails.
        While mUnsavedEdits.Count > 0
            Dim r As RowTag = mUnsavedEdits(0)
            ' Short-term stations write to the minute table, all others to the long-term table.
            Dim dbpointtable As Lantarel.Common.CedarAxBridge.DIWrapper.DataPointTableEnum = Lantarel.Common.CedarAxBridge.DIWrapper.DataPointTableEnum.DataPointInMIN
            If Not r.Configuration.UseShortTermData Then
                dbpointtable = Lantarel.Common.CedarAxBridge.DIWrapper.DataPointTableEnum.DataPointInLTA
            End If
            ' Every queued update is still attempted after an earlier one fails.
            If Not mDI.UpdateDataPointXValue(r.DataPointBasic.DataPointBasic, r.Configuration.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting), r.Configuration.CedarIntervalDefinition(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting), dbpointtable) Then
                success = False
                failed.Add(r)
            End If
            mUnsavedEdits.RemoveAt(0)
        End While
        ' Failed tags are queued again only after the loop, so one save pass tries each of them
        ' exactly once.
        mUnsavedEdits.AddRange(failed)
        Me.Cursor = Cursors.Default
        ' One message covers every failure; the failed rows remain queued and HasUnsavedEdits
        ' stays True.
        If Not success Then
            MsgBox("Not all edits were saved.", MsgBoxStyle.Exclamation, Application.ProductName)
        End If
    End Sub

    Public ReadOnly Property HasUnsavedEdits() As Boolean Implements ControlInterfaces.IAEREditableControl.HasUnsavedEdits
        Get
            Return (mUnsavedEdits IsNot Nothing) AndAlso (mUnsavedEdits.Count > 0)
        End Get
    End Property

    Public ReadOnly Property IntervalType() As AERReportDefs.AERTable3Enum Implements ControlInterfaces.IAEREditableControl.IntervalType
        Get
            ' Always reports one-minute intervals, whatever data SetData received.
            Return AERReportDefs.AERTable3Enum.MIN_1
        End Get
    End Property

    Public Event ReloadRequested As ControlInterfaces.IAEREditableControl.ReloadRequestedEventHandler Implements ControlInterfaces.IAEREditableControl.ReloadRequested

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ' The editor does not reload itself; the host handling ReloadRequested decides what to
        ' reload and calls SetData again.
        RaiseEvent ReloadRequested(Me, New EventArgs)
    End Sub

    Public Function SaveEdits() As Boolean Implements ControlInterfaces.IAEREditableControl.SaveEdits
        ToolStripButton1_Click(Me, EventArgs.Empty)
        ' Returns True only when every queued update succeeded and the queue ended up empty.
        Return Not HasUnsavedEdits
    End Function
End Class
