' Contract for an editor that exposes its QA test summaries as a list, hidden from the designer's
' property grid.
Imports System.ComponentModel
Imports Lantarel.Breeze.XmlQACert
Imports Xceed.Editors
Imports Lantarel.Breeze.UI.Editors.QA
Namespace Lantarel.Breeze.UI.Editors.QA
Public Interface IQATestEditor
    <Browsable(False)> ReadOnly Property QATests() As List(Of TestSummaryData)
End Interface
End Namespace
