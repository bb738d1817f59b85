' Declares the designer-created controls and the state fields of a partial user control for
' linearity QA test data. The controls include high-level limit and error text boxes, an APS check
' box, and a cylinders tab holding an Xceed grid. The remaining fields are the test summary data,
' the monitoring plan and component, and the cell editors the grid uses.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "Imports Statements"


Imports Lantarel.Common.General
Imports QAUIUtilities
Imports XT = Xceed.Grid

#End Region

Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class LinearityCheck : Inherits UserControl : Implements IQATestDataView

#Region "Designer Declarations"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents, so other partial files can attach handlers with Handles clauses.
    ''' </summary>
    Friend WithEvents txtHighLELimit As System.Windows.Forms.TextBox
    Friend WithEvents txtHighMeanLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents txtHighError As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents chkHighAPS As System.Windows.Forms.CheckBox
    Friend WithEvents tabCylinders As System.Windows.Forms.TabPage
    ''' <summary>
    ''' dataRowTemplate1 is the row template for this grid and ColumnManagerRow1 its column header
    ''' row.
    ''' </summary>
    Friend WithEvents xgcCylinders As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow

#End Region

#Region "Class Variable Declarations"

    ''' <summary>
    ''' Raising this event through Implements lets callers that only know IQATestDataView hear about
    ''' edits.
    ''' </summary>
    Public Event DataEdited As IQATestDataView.DataEditedEventHandler Implements IQATestDataView.DataEdited
    Public Event LinearityElementNavigationChanged As LinearityElementNavigationChangedEventHandler

    Private mtsdTestData As Lantarel.Breeze.XmlQACert.TestSummaryData
    ''' <summary>
    ''' Kept beside mtsdTestData as a second TestSummaryData reference for the original data.
    ''' </summary>
    Private mtsdOriginalData As Lantarel.Breeze.XmlQACert.TestSummaryData

    'REFERENCE TO THE MONITORING PLAN BEING USED
    Private mmpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Private mmcsComponent As Lantarel.Breeze.XmlMonPlan.ComponentData

#Region " Constants used in the control "
    ''' <summary>
    ''' A TextRow holds one piece of text rather than data cells.
    ''' </summary>
    Private mNoCylinderDataRow As XT.TextRow

#End Region

    ' When they click add row or edit a cell in the expiration column put up the dropdowns
    Private mdateEditor As XT.Editors.CellEditorManager   ' Dropdowns for the expiration column
    Private mXceedGasCodeEditor As XceedGasCodeEditor
    Private mGasCodeEditor As XT.Editors.TextEditor
    Private mGasLevelEditor As XT.Editors.CellEditorManager    ' Dropdowns for the cylinder gas level column

#End Region

End Class
End Namespace
