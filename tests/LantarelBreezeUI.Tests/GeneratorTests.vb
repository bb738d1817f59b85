Imports System.IO
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.UI

''' <summary>
''' The file generators when their working, candidate and log folders can't be created (here they
''' would lie under a plain file).
''' </summary>
<Collection("Plant")>
Public Class GeneratorTests

    <Fact>
    Public Sub AFolderThatCannotBeCreatedIsAFailureNotACancel()
        Dim blocker As String = Path.GetTempFileName()
        Try
            Dim options As New InputOptions With {.BreezeWorkingFolder = Path.Combine(blocker, "Work"),
                                                 .BreezeCandidateEDRsFolder = Path.Combine(blocker, "Candidates"),
                                                 .LogFile = Path.Combine(blocker, "Logs", "run.log")}
            Assert.Equal(EmissionsGenerator.EmissionsGenerationResult.Failed, New EmissionsGenerator With {.InputOptions = options}.GenerateEmissionsData())
            Assert.Equal(QACertGenerator.QACertGenerationResult.Failed, New QACertGenerator With {.InputOptions = options}.GenerateQAFile())
            Assert.Equal(MATSComplianceGenerator.MATSComplianceGenerationResult.Failed, New MATSComplianceGenerator With {.InputOptions = options}.GenerateMATSComplianceFile())
        Finally
            File.Delete(blocker)
        End Try
    End Sub

End Class
