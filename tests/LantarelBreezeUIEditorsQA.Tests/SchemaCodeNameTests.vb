Imports Lantarel.Breeze.UI.Editors.QA
Imports Lantarel.Breeze.XmlQACert

''' <summary>
''' The codes a QA editor shows and offers are the schema's names, though the model enums hold the
''' callers' spellings beside them (PerformedNotAllCAN = ABORTED, PerformedAll = PASSED, ...). In the
''' collection of the other editor tests: Mono's windows are not to be made on two threads at once.
''' </summary>
<Collection("Host")>
Public Class SchemaCodeNameTests

    <Fact>
    Public Sub AStackFlowToLoadCheckShowsAndOffersItsResultsUnderTheSchemaNames()
        Using check As New SFTLCheck
            check.Setup(New TestSummaryData With {.TestTypeCode = TestTypeCodeType.SFT, .TestResultCode = TestSummaryTestResultCodeType.ABORTED}, Nothing)
            Dim result As ComboBox = Find(Of ComboBox)(check, "cmbTestResult")
            Assert.Equal("ABORTED", result.Text)
            Assert.Equal({"ABORTED", "FAILED", "PASSED", "INC"}, result.Items.Cast(Of String)().ToArray())
        End Using
    End Sub

End Class
