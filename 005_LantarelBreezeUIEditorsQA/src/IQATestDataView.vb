' Declares the contract for a view that shows and edits one QA test summary alongside a monitoring
' plan. Setup hands over both objects, DataEdited and HasBeenEdited report changes, ReadOnly
' toggles editing, and QATestType and CheckQATestType concern the test type.
Imports System.ComponentModel
Imports Lantarel.Breeze.XmlQACert

Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.UI.Editors.QA
Public Interface IQATestDataView
    Sub Setup(ByVal tsdTestSummaryData As Lantarel.Breeze.XmlQACert.TestSummaryData, ByVal mpMonitoringPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan)
    Event DataEdited(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Browsable(False) hides these object-valued members from the designer's property grid.
    ''' </summary>
    <Browsable(False)> Property QATestSummaryData() As Lantarel.Breeze.XmlQACert.TestSummaryData
    <Browsable(False)> Property MonitorPlan() As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Property [ReadOnly]() As Boolean

    ReadOnly Property QATestType() As TestTypeCodeType
    Function CheckQATestType() As Boolean


    <Browsable(False)> ReadOnly Property HasBeenEdited() As Boolean

End Interface
End Namespace
