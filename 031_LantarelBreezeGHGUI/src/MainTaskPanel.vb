' A task-pane control that turns clicks on its fixed tasks into a single ItemClick event carrying
' an action code, the clicked task's text and, for unit tasks, a unit ID. Unit tasks are created
' at run time by AddUnit, directly or through the Subpart C and D helpers. Each is tagged "UNIT",
' moved to the Add Unit task's position and wired to a selection handler that raises ClickedUnit.
' The unit ID is not kept apart from the task; GetUnitIDFromTask recovers it by parsing the task
' text, so the text format AddUnit builds and that parser must stay in step.
Imports Lantarel.BreezeGHG.XmlEggrt
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Public Class MainTaskPanel

    ''' <summary>
    ''' Action codes carried by ItemClick: each fixed task's click handler sends one member,
    ''' unit-task selection sends ClickedUnit, and no code here raises None.
    ''' </summary>
    Public Enum MainTaskPanelAction
        None = 0
        ImportGHGXmlFile = 1
        FacilityInfo = 2
        GeneralReportInfo = 3
        SubpartDD = 4
        EmissionRollup = 5
        CertificationStatement = 6
        SaveGHGXmlToFile = 7
        ViewGHGXml = 8
        ReportingNoticeFor2012 = 9
        ReportingNoticeFor2013 = 10
        AddUnit = 99
        ClickedUnit = 100
        ViewTableA1 = 200
        ViewTableC1 = 201
        ViewTableC2 = 202
        BrowsePart98 = 203
    End Enum

    ''' <summary>
    ''' UnitID is Nothing for every action except ClickedUnit, where it holds the ID parsed from the
    ''' selected task's text.
    ''' </summary>
    Public Class MainTaskPanelActionEventArgs
        Inherits EventArgs
        Public Action As MainTaskPanelAction
        Public Text As String
        Public UnitID As String


        Public Sub New(ByVal action As MainTaskPanelAction, ByVal text As String, ByVal unitID As String)
            Me.Action = action
            Me.Text = text
            Me.UnitID = unitID
        End Sub
    End Class

    ''' <summary>
    ''' Marks run-time unit tasks so RemoveAllUnits can tell them apart from the designer-built
    ''' tasks in the same group.
    ''' </summary>
    Private cstrUnitTaskTag As String = "UNIT"

    ''' <summary>
    ''' The same string that Task_FacilityInfo_Click sends as Text with the FacilityInfo action.
    ''' </summary>
    Public ReadOnly Property FacilityInfoTaskTitle() As String
        Get
            Return Task_FacilityInfo.Text
        End Get
    End Property


    ''' <summary>
    ''' A unit with Part75Details gets the "Subpart C Type 6" label, otherwise "Subpart C"; the
    ''' label only affects the task text.
    ''' </summary>
    Public Sub AddUnit_SubpartC(ByVal u As XmlEggrt.UnitsCDetailsDataType, ByVal selectUnitTask As Boolean)
        Dim strUnitType As String

        strUnitType = "Subpart C"
        If u.Part75Details IsNot Nothing Then
            strUnitType = "Subpart C Type 6"
        End If

        AddUnit(strUnitType, u.UnitIdentification.UnitName, u.UnitIdentification.UnitDescription, selectUnitTask)
    End Sub

    Public Sub AddUnit_SubpartD(ByVal u As XmlEggrt.UnitDDetailsDataType, ByVal selectUnitTask As Boolean)
        Dim strUnitType As String
        strUnitType = "Subpart D"
        AddUnit(strUnitType, u.UnitIdentification.UnitName, u.UnitIdentification.UnitDescription, selectUnitTask)
    End Sub

    ''' <summary>
    ''' For unitType "Subpart D", unitID "B-1" and description "Boiler", the text is "Subpart D
    ''' unit:  B-1  (Boiler)", from which GetUnitIDFromTask gets "B-1". Without a description the
    ''' text is just the ID, with no colon, so the whole text is read back as the ID.
    ''' </summary>
    Public Sub AddUnit(ByVal unitType As String, ByVal unitID As String, ByVal unitDescription As String, ByVal selectUnitTask As Boolean)
        Dim taskUnit As Task
        Dim strUnitTaskText As String

        If Not String.IsNullOrEmpty(unitDescription) Then
            strUnitTaskText = String.Format("{0} unit:  {1}  ({2})", unitType, unitID, unitDescription)
        Else
            strUnitTaskText = unitID
        End If
        taskUnit = New Task
        taskUnit.Text = strUnitTaskText
        taskUnit.Image = My.Resources.bullet_square_green
        taskUnit.Tag = cstrUnitTaskTag
        TaskGroup_GHGData.Items.Add(taskUnit)
        ' The task is added first and then moved to the Add Unit task's current index, so unit
        ' tasks are placed at that position in the group.
        taskUnit.Index = Task_AddUnit.Index
        AddHandler taskUnit.SelectedChanged, AddressOf Task_OneUnit_SelectedChanged
        ' The handler is attached before selecting, so selecting here raises ItemClick with
        ' ClickedUnit at once.
        If selectUnitTask Then
            taskUnit.Select()
        End If
    End Sub

    ''' <summary>
    ''' Matching uses the ID parsed from each task's text with a case-sensitive compare; only the
    ''' first match is removed. Leaving right after Remove also stops the For Each from going on
    ''' over the changed collection.
    ''' </summary>
    Public Sub RemoveUnit(ByVal unitID As String)
        Dim curItem As SmartItem
        Dim curTask As Task

        If String.IsNullOrEmpty(unitID) Then
            Exit Sub
        End If

        For Each curItem In TaskGroup_GHGData.Items
            If TypeOf curItem Is Task Then
                curTask = DirectCast(curItem, Task)
                If String.Compare(GetUnitIDFromTask(curTask), unitID) = 0 Then
                    TaskGroup_GHGData.Items.Remove(curItem)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matching tasks are gathered first and removed in a second loop, because removing from Items
    ''' while a For Each walks it would break the enumeration.
    ''' </summary>
    Public Sub RemoveAllUnits()
        Dim curItem As SmartItem
        Dim curTask As Task
        Dim unitTasks As New List(Of Task)


        For Each curItem In TaskGroup_GHGData.Items
            If TypeOf curItem Is Task Then
                curTask = DirectCast(curItem, Task)
                ' The Nothing check comes first, so tasks without a tag are skipped instead of
                ' being compared.
                If curTask.Tag IsNot Nothing AndAlso curTask.Tag = cstrUnitTaskTag Then
                    unitTasks.Add(curTask)
                End If
            End If
        Next

        For Each curTask In unitTasks
            ' Detaches the selection handler that AddUnit attached before the task is dropped.
            RemoveHandler curTask.SelectedChanged, AddressOf Task_OneUnit_SelectedChanged
            TaskGroup_GHGData.Items.Remove(curTask)
        Next
    End Sub


    Public Event ItemClick(ByVal sender As Object, ByVal e As MainTaskPanelActionEventArgs)

    Private Sub TaskImportXmlFile_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles TaskImportXmlFile.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ImportGHGXmlFile, TaskImportXmlFile.Text, Nothing))
    End Sub

    Private Sub Task_AddUnit_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_AddUnit.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.AddUnit, Task_AddUnit.Text, Nothing))
    End Sub

    Private Sub Task_RY2012Notice_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_RY2012Notice.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ReportingNoticeFor2012, Task_RY2012Notice.Text, Nothing))
    End Sub

    Private Sub Task_RY2013Notice_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_RY2013Notice.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ReportingNoticeFor2013, Task_RY2013Notice.Text, Nothing))
    End Sub


    Private Sub Task_FacilityInfo_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_FacilityInfo.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.FacilityInfo, Task_FacilityInfo.Text, Nothing))
    End Sub

    Private Sub Task_ReportYearInfo_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_ReportYearInfo.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.GeneralReportInfo, Task_ReportYearInfo.Text, Nothing))
    End Sub

    Private Sub Task_SubpartDD_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_SubpartDD.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.SubpartDD, Task_SubpartDD.Text, Nothing))
    End Sub

    Private Sub Task_EmissionsRollupData_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_EmissionsRollupData.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.EmissionRollup, Task_EmissionsRollupData.Text, Nothing))
    End Sub

    Private Sub Task_Save_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_SaveXml.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.SaveGHGXmlToFile, Task_SaveXml.Text, Nothing))
    End Sub

    Private Sub Task_ViewXml_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_ViewXml.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ViewGHGXml, Task_ViewXml.Text, Nothing))
    End Sub

    Private Sub Task_CertStatement_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_CertStatement.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.CertificationStatement, Task_CertStatement.Text, Nothing))
    End Sub

    ''' <summary>
    ''' SelectedChanged also fires when a task loses selection, so only the newly selected task
    ''' raises ClickedUnit.
    ''' </summary>
    Private Sub Task_OneUnit_SelectedChanged(sender As Object, e As EventArgs)
        Dim strUnitID As String

        If Not DirectCast(sender, Task).Selected Then
            Exit Sub
        End If

        strUnitID = GetUnitIDFromTask(DirectCast(sender, Task))
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ClickedUnit, DirectCast(sender, Task).Text, strUnitID))
    End Sub

    Private Sub Task_TableA1_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_TableA1.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ViewTableA1, Task_TableA1.Text, Nothing))
    End Sub

    Private Sub Task_TableC1_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_TableC1.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ViewTableC1, Task_TableC1.Text, Nothing))
    End Sub

    Private Sub Task_TableC2_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_TableC2.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.ViewTableC2, Task_TableC2.Text, Nothing))
    End Sub

    Private Sub Task_BrowsePart98_Click(sender As System.Object, e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Task_BrowsePart98.Click
        RaiseEvent ItemClick(Me, New MainTaskPanelActionEventArgs(MainTaskPanelAction.BrowsePart98, Task_BrowsePart98.Text, Nothing))
    End Sub

    ''' <summary>
    ''' Returns "" for empty text. Text containing ":" is the AddUnit format; ExtractEnclosedString
    ''' is given ":" and "(" as delimiters, and Trim strips the two-space padding AddUnit puts
    ''' around the ID. Any other text is returned whole as the ID.
    ''' </summary>
    Private Function GetUnitIDFromTask(ByVal task As Task) As String
        If String.IsNullOrEmpty(task.Text) Then
            Return ""
        End If
        If task.Text.Contains(":") Then
            Return Common.General.StringRoutines.ExtractEnclosedString(task.Text, ":", "(").Trim
        Else
            Return task.Text
        End If
    End Function


    Public Sub New()
        InitializeComponent()
        ' Visibility is set once, from the clock at construction: the 2012 notice task shows only
        ' while the year is 2013 or earlier, and the 2013 notice task while it is 2014 or earlier.
        Task_RY2012Notice.Visible = (Date.Now.Year <= 2013)
        Task_RY2013Notice.Visible = (Date.Now.Year <= 2014)
    End Sub
End Class
