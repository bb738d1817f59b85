Imports System.IO
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.UI

''' <summary>
''' The file generators when their working, candidate and log folders can't be created (here they
''' would lie under a plain file), and Cancel in the MATS compliance panel.
''' </summary>
<Collection("Plant")>
Public Class GeneratorTests

    ''' <summary>
    ''' Shared fixture of the "Plant" collection; xUnit hands the same instance to every test class
    ''' in that collection, so all of them see one set of plant folders.
    ''' </summary>
    Private ReadOnly mPlant As PlantFixture

    Public Sub New(ByVal plant As PlantFixture)
        mPlant = plant
    End Sub

    <Fact>
    Public Sub CancelStopsTheMATSComplianceRun()
        ' Set before the panel is created and set up, so the run reads the fixture's folder tree
        ' and not whatever folder the process environment held.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mPlant.Root)
        Dim unit As New UserQFU With {.FirstDateInQuarter = New Date(2020, 1, 1), .ORIS = 1234, .FacilityName = "Plant", .UnitID = "1",
                                      .UnitFolder = mPlant.UnitFolder, .MonPlanFileFromUser = Path.Combine(mPlant.UnitFolder, "plan.xml"),
                                      .SQLSiteID = "PLANT1", .SQLConfigConnection = "config", .SQLDataConnection = "data"}
        Using window As New Form, panel As New MATSComplianceGeneratorUI, dialogs As New DialogAnswers
            window.Controls.Add(panel)
            window.Show()
            panel.Setup(unit)
            Find(Of Button)(panel, "buttonStart").PerformClick()
            Find(Of Button)(panel, "buttonCancel").PerformClick()
            ' The run finishes on a worker, so the form's message loop is pumped until Start is
            ' enabled again. The two-minute cap makes a hung run fail the assertions below instead
            ' of blocking the test.
            Dim until As Date = Now.AddMinutes(2)
            Do Until Find(Of Button)(panel, "buttonStart").Enabled OrElse Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.Contains("Cancelled.", Find(Of RichTextBox)(panel, "ProgressAndErrorsList").Text)
            ' The log path is read from the panel's text box, so the assertion checks the file
            ' this run wrote.
            Assert.Contains("--Result=Cancelled", File.ReadAllText(Find(Of TextBox)(panel, "txtLogFile").Text))
        End Using
    End Sub

    <Fact>
    Public Sub AFolderThatCannotBeCreatedIsAFailureNotACancel()
        ' GetTempFileName creates a real empty file. Each folder in the options is placed under
        ' that file, so none of them can be created.
        Dim blocker As String = Path.GetTempFileName()
        Try
            Dim options As New InputOptions With {.BreezeWorkingFolder = Path.Combine(blocker, "Work"),
                                                 .BreezeCandidateEDRsFolder = Path.Combine(blocker, "Candidates"),
                                                 .LogFile = Path.Combine(blocker, "Logs", "run.log")}
            ' All three generators get the same options, and each must report Failed, not
            ' Cancelled.
            Assert.Equal(EmissionsGenerator.EmissionsGenerationResult.Failed, New EmissionsGenerator With {.InputOptions = options}.GenerateEmissionsData())
            Assert.Equal(QACertGenerator.QACertGenerationResult.Failed, New QACertGenerator With {.InputOptions = options}.GenerateQAFile())
            Assert.Equal(MATSComplianceGenerator.MATSComplianceGenerationResult.Failed, New MATSComplianceGenerator With {.InputOptions = options}.GenerateMATSComplianceFile())
        Finally
            ' Runs even when an assertion throws, so the temporary file is not left behind.
            File.Delete(blocker)
        End Try
    End Sub

End Class
