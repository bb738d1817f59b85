Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

''' <summary>
''' The utility's window: choose an approval and month, review and edit the station status and
''' the interval data (a tab per interval reported), then create, preview and submit the file.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Created in frmMain_Load and handed to config loading, ReportCreate1.Setup and every editor's
    ''' SetData; disposed in frmMain_FormClosed.
    ''' </summary>
    Private mDI As DIWrapper
    ''' <summary>
    ''' Keyed by approval ID. When loading returns Nothing, the selector gets Nothing and
    ''' LoadSelection stops right after ReportCreate1.Setup.
    ''' </summary>
    Private mConfig As AERConfigDefs.AERConfigurationDictionary
    Private mMsgWindow As New MessageWindow
    ''' <summary>
    ''' Interval tabs built by LoadSelection. Each holds one RDIntervalEditor as Controls(0), which
    ''' EditableControls relies on when it casts that control.
    ''' </summary>
    Private mIntervalPages As New List(Of TabPage)

    Public Sub New()
        InitializeComponent()
        ' Removed in frmMain_FormClosed with the same AddressOf on the same mMsgWindow instance,
        ' so both delegates are equal and the removal takes effect.
        AddHandler MessageRaising.LantarelMessage, AddressOf mMsgWindow.AddCalranexEventMessage
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DAHS 0 is the first one the host knows.
        mDI = New DIWrapper()
        mConfig = AERConfigDefs.GetAERConfigurationDictionary(mDI)
        If mConfig Is Nothing Then
            ReportSelection1.SetApprovalIDs(Nothing)
        Else
            ' Keys are sorted ascending, so the selector lists IDs in numeric order; for example,
            ' keys 7, 3 and 12 appear as 3, 7, 12.
            ReportSelection1.SetApprovalIDs(mConfig.Keys.OrderBy(Function(k) k).ToList())
        End If
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing may be cancelled here because canCancel is True. Cancel keeps the form open; Yes
        ' or No let it close.
        e.Cancel = Not SavePendingEdits(True)
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler MessageRaising.LantarelMessage, AddressOf mMsgWindow.AddCalranexEventMessage
        ' mDI is still Nothing if Load never ran.
        If mDI IsNot Nothing Then mDI.Dispose()
    End Sub

    Private Sub mnuMessages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMessages.Click
        mMsgWindow.Show()
        mMsgWindow.BringToFront()
    End Sub

    Private Sub ReportSelection1_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ReportSelection1.SelectionChanged
        LoadSelection()
    End Sub

    ''' <summary>
    ''' Handles SSEditor1 directly, and the interval editors through AddHandler in LoadSelection.
    ''' Any of them rebuilds every tab from fresh data.
    ''' </summary>
    Private Sub Editor_ReloadRequested(ByVal sender As Object, ByVal e As EventArgs) Handles SSEditor1.ReloadRequested
        LoadSelection()
    End Sub

    Private Function EditableControls() As List(Of ControlInterfaces.IAEREditableControl)
        ' Puts SSEditor1 first, then the interval editors in tab order. The cast throws if a
        ' page's first control does not implement IAEREditableControl.
        Dim controls As New List(Of ControlInterfaces.IAEREditableControl) From {SSEditor1}
        controls.AddRange(mIntervalPages.Select(Function(p) CType(p.Controls(0), ControlInterfaces.IAEREditableControl)))
        Return controls
    End Function

    ''' <summary>
    ''' Offers to save the views' unsaved edits; False when the user cancels.
    ''' </summary>
    Private Function SavePendingEdits(ByVal canCancel As Boolean) As Boolean
        Dim unsaved As List(Of ControlInterfaces.IAEREditableControl) = EditableControls().Where(Function(c) c.HasUnsavedEdits).ToList()
        ' No editor with unsaved edits means no prompt and a True result.
        If unsaved.Count = 0 Then Return True
        ' Yes saves every unsaved editor. No returns True without saving. Cancel, offered only
        ' when canCancel, returns False.
        Select Case MsgBox("Save the edits first?", If(canCancel, MsgBoxStyle.YesNoCancel, MsgBoxStyle.YesNo) Or MsgBoxStyle.Question, Application.ProductName)
            Case MsgBoxResult.Yes
                unsaved.ForEach(Sub(c) c.SaveEdits())
            Case MsgBoxResult.Cancel
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Sets the report up for the chosen approval and month and loads the month's data into the
    ''' station status tab and a tab for each interval the approval reports.
    ''' </summary>
    Private Sub LoadSelection()
        ' Cancel is not offered because the selection has already changed. Answering No loses the
        ' edits when the interval pages are disposed below.
        SavePendingEdits(False)
        For Each page As TabPage In mIntervalPages
            TabControl1.TabPages.Remove(page)
            page.Dispose()
        Next
        ' Clearing the list keeps EditableControls from reaching disposed pages.
        mIntervalPages.Clear()

        Dim appID As Integer? = ReportSelection1.SelectedApprovalID
        Dim month As Date? = ReportSelection1.SelectedReportTime
        ' Without both an approval and a month, the interval tabs stay removed and ReportCreate1
        ' is not set up.
        If Not appID.HasValue OrElse Not month.HasValue Then Return
        ' Runs before the config check, so ReportCreate1 receives the selection even for an
        ' approval with no configuration.
        ReportCreate1.Setup(mDI, mConfig, appID.Value, month.Value)
        If mConfig Is Nothing OrElse Not mConfig.ContainsKey(appID.Value) Then Return

        Me.Cursor = Cursors.WaitCursor
        Dim config As AERConfigDefs.AERApprovalConfigurationDictionary = mConfig(appID.Value)
        Dim data As AERDataImport.AERData = AERDataImport.LoadData(mDI, config, month.Value, Nothing)
        ' When no data loads, SSEditor1 keeps whatever it showed before and no interval tabs are
        ' added.
        If data IsNot Nothing Then
            SSEditor1.SetData(mDI, config, data)
            ' The set removes intervals shared by stations and orders tabs by enum value. Stations
            ' reporting {2,1} and {1,3} give three tabs, ordered 1, 2, 3.
            Dim intervals As New SortedSet(Of AERReportDefs.AERTable3Enum)
            For Each station As AERConfigDefs.AERStationConfiguration In config.Stations
                intervals.UnionWith(station.IntervalsReported)
            Next
            For Each interval As AERReportDefs.AERTable3Enum In intervals
                Dim page As New TabPage(AERReportDefs.Table3EnumToString(interval))
                TabControl1.TabPages.Add(page)
                mIntervalPages.Add(page)
                Dim editor As New RDIntervalEditor With {.Dock = DockStyle.Fill}
                page.Controls.Add(editor)
                ' The range runs from the selected report time to one calendar month after it.
                editor.SetData(month.Value, month.Value.AddMonths(1), interval, mDI, config, data)
                AddHandler editor.ReloadRequested, AddressOf Editor_ReloadRequested
            Next
        End If
        Me.Cursor = Cursors.Default
    End Sub

End Class
