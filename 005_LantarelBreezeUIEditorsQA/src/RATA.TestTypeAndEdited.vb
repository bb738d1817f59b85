' Reports, through IQATestDataView, whether the loaded test data is a RATA test and whether the
' editor's edited flag is set.
Imports System.ComponentModel

Imports Xceed.Editors
Imports Xceed.Grid

Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView


    Public Function CheckQATestType() As Boolean Implements IQATestDataView.CheckQATestType
        ' AndAlso short-circuits, so missing test data yields False instead of reading
        ' TestTypeCode on Nothing.
        If mtsdTestData IsNot Nothing AndAlso mtsdTestData.TestTypeCode = TestTypeCodeType.RATA Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Hidden from the designer's property grid, since the value is runtime state.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean Implements IQATestDataView.HasBeenEdited
        Get
            Return mblnEdited
        End Get
    End Property
End Class
End Namespace
