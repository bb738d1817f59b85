Imports System.IO
Imports System.Reflection
Imports Lantarel.Breeze.UI
Imports Xceed.SmartUI

''' <summary>
''' The main window in this process, given the units and quarter as the selection dialog hands them
''' over; a timer answers its message boxes.
''' </summary>
<Collection("Plant")>
Public Class MainTests

    ''' <summary>
    ''' Collection fixture that supplies the plant root and unit folder; it is shared with the other
    ''' classes of the "Plant" collection.
    ''' </summary>
    Private ReadOnly mPlant As PlantFixture

    Public Sub New(ByVal plant As PlantFixture)
        mPlant = plant
    End Sub

    <Fact>
    Public Sub AUnitThatFailsToLoadLeavesOnlyTheSelectionTasks()
        ' Must be set before Main is constructed, so the window reads the fixture's folders.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mPlant.Root)
        Dim unit1 As New UserQFU With {.FirstDateInQuarter = New Date(2020, 1, 1), .ORIS = 1234, .FacilityName = "Plant", .UnitID = "1",
                                       .UnitFolder = mPlant.UnitFolder, .MonPlanFileFromUser = Path.Combine(mPlant.UnitFolder, "plan.xml"),
                                       .SQLSiteID = "PLANT1", .SQLConfigConnection = "config", .SQLDataConnection = "data"}
        ' Unit 2 of the facility list names a plan but no unit folder.
        Dim unit2 As UserQFU = CType(unit1.Clone(), UserQFU)
        unit2.UnitID = "2"
        unit2.UnitFolder = Nothing
        ' mSelectedQFU is private. Reflection sets it as the selection dialog would, and
        ' UpdateQFURelatedStuff is then called directly to apply the selection.
        Dim selected As FieldInfo = GetType(Main).GetField("mSelectedQFU", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using window As New Main, dialogs As New DialogAnswers
            ' The "QA" item is looked up by its text and kept, so its Enabled can be read after
            ' each update.
            Dim qa As SmartItem = Find(Of SmartControl)(window, "SmartExplorerTaskPane1").Items.Single(Function(g) g.Text = "QA")
            selected.SetValue(window, unit1)
            window.UpdateQFURelatedStuff()
            Assert.True(qa.Enabled)

            ' Queued before the update, because loading unit 2 (UnitFolder is Nothing) opens one
            ' message box during UpdateQFURelatedStuff.
            dialogs.AnswerButton("OK")    ' Can't load required data.
            selected.SetValue(window, unit2)
            window.UpdateQFURelatedStuff()
            ' An empty queue shows the box was opened and answered. Unexpected stays Nothing only
            ' if no dialog appeared without a queued answer.
            Assert.Empty(dialogs.Answers)
            Assert.Null(dialogs.Unexpected)
            Assert.False(qa.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAfterNewFileAsksForANameInsteadOfOverwritingTheOpenFile()
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mPlant.Root)
        ' A copy is edited so facility.xml stays as it is for other tests; the True argument
        ' overwrites a copy left by an earlier run.
        Dim facilityFile As String = Path.Combine(mPlant.Root, "facility-copy.xml")
        File.Copy(Path.Combine(mPlant.Root, "facility.xml"), facilityFile, True)
        Dim before As String = File.ReadAllText(facilityFile)
        Using window As New Form, editor As New ConfigureQFU, dialogs As New DialogAnswers
            window.Controls.Add(editor)
            window.Show()
            ' The editor's Filename is kept here and put back before the editor is disposed.
            Dim setting As String = editor.Filename
            editor.Filename = facilityFile
            Find(Of Button)(editor, "btnNewFile").PerformClick()
            ' After New File, Save must ask for a name in a Save File dialog. Cancelling that
            ' dialog must leave the copy untouched.
            dialogs.AnswerButton("Cancel")    ' Save File
            Find(Of Button)(editor, "btnSave").PerformClick()
            editor.Filename = setting
            Assert.Empty(dialogs.Answers)
            Assert.Null(dialogs.Unexpected)
        End Using
        ' Equal text proves Save did not write to the file that was open before New File.
        Assert.Equal(before, File.ReadAllText(facilityFile))
    End Sub
End Class
