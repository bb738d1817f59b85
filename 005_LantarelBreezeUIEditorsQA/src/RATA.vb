' A Windows Forms user control that implements IQATestDataView and declares the controls for a
' test summary, a RATA data group with a two-column table layout, and two Xceed grids, fraPGVP's
' xgcPGVP and fraAETB's xgcAETB. The class holds two TestSummaryData references, a monitoring plan
' and a monitoring system record, edited and read-only flags, grid column keys, date and time
' format strings, grid cell editors and placeholder text rows. The partial class's other
' declarations act on this state. Dispose releases the designer component container before the
' base class cleans up the control and its children.
Option Explicit On

Imports Lantarel.Breeze.UI.Editors.QA.QAUIUtilities
Imports Xceed.Grid.Editors
Imports Xceed.Grid
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when disposing the component container
        ' throws, so the window handle and child controls are still released.
        Try
            ' Components are released only on an explicit Dispose call (disposing is True); on the
            ' finalizer path they are left alone. The IsNot Nothing check covers a container that
            ' was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the partial class bind to these controls'
    ''' events. Friend scope exposes them to other code in the same assembly.
    ''' </summary>
    Friend WithEvents txtBeginTime As System.Windows.Forms.TextBox
    Friend WithEvents txtTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtUSPID As System.Windows.Forms.TextBox
    Friend WithEvents lblBeginTime As System.Windows.Forms.Label
    Friend WithEvents lblTestReason As System.Windows.Forms.Label
    Friend WithEvents lblTestNumber As System.Windows.Forms.Label
    Friend WithEvents lblUSPID As System.Windows.Forms.Label
    Friend WithEvents cmbTestReason As System.Windows.Forms.ComboBox
    Friend WithEvents pnlTestSummaryRight As System.Windows.Forms.Panel
    Friend WithEvents txtTestResult As System.Windows.Forms.TextBox
    Friend WithEvents lblTestResult As System.Windows.Forms.Label
    Friend WithEvents txtEndTime As System.Windows.Forms.TextBox
    Friend WithEvents chkGracePeriod As System.Windows.Forms.CheckBox
    Friend WithEvents txtMID As System.Windows.Forms.TextBox
    Friend WithEvents lblEndTime As System.Windows.Forms.Label
    Friend WithEvents lblGracePeriod As System.Windows.Forms.Label
    Friend WithEvents lblMID As System.Windows.Forms.Label
    Friend WithEvents fraRATAData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpRATAData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlRATADataLeft As System.Windows.Forms.Panel
    Friend WithEvents cmbFrequency As System.Windows.Forms.ComboBox
    Friend WithEvents txtBAF As System.Windows.Forms.TextBox
    Friend WithEvents lblFrequency As System.Windows.Forms.Label
    Friend WithEvents lblOverallBAF As System.Windows.Forms.Label
    Friend WithEvents tlpRATADataRight As System.Windows.Forms.Panel
    Friend WithEvents txtLoadLevelCount As System.Windows.Forms.TextBox
    Friend WithEvents txtRelativeAccuracy As System.Windows.Forms.TextBox
    Friend WithEvents lblNumOfLevels As System.Windows.Forms.Label
    Friend WithEvents lblRelativeAccuracy As System.Windows.Forms.Label
    Friend WithEvents txtLowPercent As System.Windows.Forms.TextBox
    Friend WithEvents txtMidPercent As System.Windows.Forms.TextBox
    Friend WithEvents txtHighPercent As System.Windows.Forms.TextBox
    Friend WithEvents txtEndHistoryDate As System.Windows.Forms.TextBox
    Friend WithEvents txtBeginHistoryDate As System.Windows.Forms.TextBox
    Friend WithEvents cmbClaim As System.Windows.Forms.ComboBox
    Friend WithEvents lblLowPercent As System.Windows.Forms.Label
    Friend WithEvents lblMidPercent As System.Windows.Forms.Label
    Friend WithEvents lblHighPercent As System.Windows.Forms.Label
    Friend WithEvents lblEndDate As System.Windows.Forms.Label
    Friend WithEvents lblBeginDate As System.Windows.Forms.Label
    Friend WithEvents lblClaim As System.Windows.Forms.Label
    ''' <summary>
    ''' An ErrorProvider draws an error icon beside any control given a non-empty error string, so
    ''' validation messages can appear without a dialog.
    ''' </summary>
    Friend WithEvents errErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents pnlPGVPAETB As System.Windows.Forms.Panel
    Friend WithEvents tlpPGVPAETB As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraPGVP As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The grid draws from the Xceed.Grid library imported above. Its data row template and column
    ''' manager row are declared next to it, and the AETB grid below follows the same pattern.
    ''' </summary>
    Friend WithEvents xgcPGVP As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow3 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents fraAETB As System.Windows.Forms.GroupBox
    Friend WithEvents xgcAETB As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate3 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow4 As Xceed.Grid.ColumnManagerRow

#Region " Private attributes "

    ''' <summary>
    ''' These two fields share the TestSummaryData type but are separate references. Code that
    ''' compares or restores data has to choose the correct one.
    ''' </summary>
    Private mtsdTestData As TestSummaryData
    Private mtsdOriginalData As TestSummaryData
    Private mmpMonPlan As MonitoringPlan
    Private mmsdSystem As MonitoringSystemData

    ''' <summary>
    ''' Boolean fields default to False in VB, so a new control starts as unedited and editable
    ''' until code sets these flags.
    ''' </summary>
    Private mblnEdited As Boolean
    Private mblnReadOnly As Boolean

    ' Xceed Grid column name constants
    Private Const MCONST_RATARUNCOL_RUNNUMBER As String = "RunNumber"
    Private Const MCONST_RATARUNCOL_BEGINDATE As String = "BeginDate"
    Private Const MCONST_RATARUNCOL_BEGINTIME As String = "BeginTime"
    Private Const MCONST_RATARUNCOL_ENDDATE As String = "EndDate"
    Private Const MCONST_RATARUNCOL_ENDTIME As String = "EndTime"
    Private Const MCONST_RATARUNCOL_CEMVALUE As String = "CEMValue"
    Private Const MCONST_RATARUNCOL_REFVALUE As String = "REFValue"
    Private Const MCONST_RATARUNCOL_VALUEDIFF As String = "ValueDiff"
    Private Const MCONST_RATARUNCOL_LOAD As String = "Load"
    Private Const MCONST_RATARUNCOL_STATUS As String = "Status"

    ''' <summary>
    ''' The FLOWRUNCOL and TRAVRUNCOL groups use the same naming scheme for separate run-level
    ''' column sets. No two constants in the same group share a value, which keeps the keys unique
    ''' within a grid.
    ''' </summary>
    Private Const MCONST_FLOWRUNCOL_TRAVCOUNT As String = "TravCount"
    Private Const MCONST_FLOWRUNCOL_BAR As String = "BarPressure"
    Private Const MCONST_FLOWRUNCOL_STATIC As String = "StaticPressure"
    Private Const MCONST_FLOWRUNCOL_O2 As String = "O2Percent"
    Private Const MCONST_FLOWRUNCOL_CO2 As String = "CO2Percent"
    Private Const MCONST_FLOWRUNCOL_H2O As String = "H2OPercent"
    Private Const MCONST_FLOWRUNCOL_DRYMOL As String = "DryMolWeight"
    Private Const MCONST_FLOWRUNCOL_WETMOL As String = "WetMolWeight"
    Private Const MCONST_FLOWRUNCOL_VELNOWAF As String = "VelWithoutWAF"
    Private Const MCONST_FLOWRUNCOL_VELWITHWAF As String = "VelWithWAF"
    Private Const MCONST_FLOWRUNCOL_CALWAF As String = "CalcWAF"
    Private Const MCONST_FLOWRUNCOL_FLOW As String = "FlowRate"

    Private Const MCONST_TRAVRUNCOL_PROBEID As String = "ProbeID"
    Private Const MCONST_TRAVRUNCOL_PROBETYPE As String = "ProbeType"
    Private Const MCONST_TRAVRUNCOL_PRESSCODE As String = "PressCode"
    Private Const MCONST_TRAVRUNCOL_TRAVMETHID As String = "MethodTravID"
    Private Const MCONST_TRAVRUNCOL_VELCOEF As String = "VelocityCoeff"
    Private Const MCONST_TRAVRUNCOL_PROBEDATE As String = "ProbeDate"
    Private Const MCONST_TRAVRUNCOL_VELDIFF As String = "VelocityDiff"
    Private Const MCONST_TRAVRUNCOL_VELDIFFPRESS2 As String = "SquareVelDiffPress"
    Private Const MCONST_TRAVRUNCOL_TTEMP As String = "TStackTemp"
    Private Const MCONST_TRAVRUNCOL_USED As String = "PointUsed"
    Private Const MCONST_TRAVRUNCOL_WAFCOUNT As String = "WAFPointNumber"
    Private Const MCONST_TRAVRUNCOL_YAW As String = "Yaw"
    Private Const MCONST_TRAVRUNCOL_PITCH As String = "Pitch"
    Private Const MCONST_TRAVRUNCOL_CALCVEL As String = "CalcVelocity"
    Private Const MCONST_TRAVRUNCOL_REPLACEVEL As String = "ReplaceVelocity"

    Private Const MCONST_PGVPCOL_VENDOR As String = "VendorID"
    Private Const MCONST_PGVPCOL_ID As String = "CylID"
    Private Const MCONST_PGVPCOL_EXP As String = "Expiration"
    Private Const MCONST_PGVPCOL_GASCODE As String = "GasCode"
    Private Const MCONST_PGVPCOL_GASLVL As String = "GasLevel"

    Private Const MCONST_AETBCOL_QI_LASTNAME As String = "LastName"
    Private Const MCONST_AETBCOL_QI_FIRSTNAME As String = "FirstName"
    Private Const MCONST_AETBCOL_QI_MINITIAL As String = "MiddleInitial"
    Private Const MCONST_AETBCOL_AETB_NAME As String = "AETBName"
    Private Const MCONST_AETBCOL_AETB_PHONE As String = "AETBPhone"
    Private Const MCONST_AETBCOL_AETB_EMAIL As String = "AETBEMail"
    Private Const MCONST_AETBCOL_QI_EXAMDATE As String = "ExamDate"
    Private Const MCONST_AETBCOL_PROV_NAME As String = "ProviderName"
    Private Const MCONST_AETBCOL_PROV_EMAIL As String = "ProviderEMail"

    ''' <summary>
    ''' In .NET custom formats MM is the month and mm is minutes, and HH is a 24-hour clock running
    ''' 00 to 23. Changing the case of a letter changes the field it produces. This format uses a
    ''' two-digit year, while the date format below uses four digits.
    ''' </summary>
    Private Const MCONST_RUNTIMEFORMAT As String = "MM/dd/yy HH:mm"
    Private Const MCONST_DATEFORMAT As String = "MM/dd/yyyy"
    Private Const MCONST_TIMEFORMAT As String = "HH:mm"

    ''' <summary>
    ''' These TextRow references are meant for text rows shown in a grid when it has no data. Each
    ''' grid has its own field, so each placeholder can be handled on its own.
    ''' </summary>
    Private mNoRunDataRow As TextRow
    Private mNoPGVPDataRow As TextRow
    Private mNoAETBDataRow As TextRow

    ''' <summary>
    ''' Despite the MCONST prefix these are mutable instance String fields, not Const values. They
    ''' are Nothing until assigned and may differ from one instance to another.
    ''' </summary>
    Private MCONST_LOADSUMM_FORMAT As String
    Private MCONST_LOADDATA_FORMAT As String
    Private MCONST_RUNSUMM_FORMAT As String
    Private MCONST_RUNDATA_FORMAT As String

    ''' <summary>
    ''' Each CellEditorManager can be assigned to several grid columns. Keeping them in fields lets
    ''' one editor instance be reused instead of creating a new one for each column.
    ''' </summary>
    Private mdateTimeEditor As CellEditorManager
    Private mdateEditor As CellEditorManager
    Private mTimeEditor As CellEditorManager
    Private mprobeTypeEditor As CellEditorManager
    Private mpressMeasEditor As CellEditorManager

    ''' <summary>
    ''' The gas code has both a custom editor field and a plain TextEditor field, which allows a
    ''' choice of editor for gas code cells.
    ''' </summary>
    Private mXceedGasCodeEditor As XceedGasCodeEditor
    Private mGasCodeEditor As TextEditor
    Private mGasLevelEditor As CellEditorManager

    ''' <summary>
    ''' This list is Nothing until it is created, so any code that reads it must handle the
    ''' unassigned case.
    ''' </summary>
    Private mLoadedRATAList As List(Of RATARunData)

#End Region

#Region " IDataView "

    ''' <summary>
    ''' Implements declares this as the DataEdited event of IQATestDataView. It is raised with
    ''' RaiseEvent inside the class, and listeners attach with AddHandler or Handles.
    ''' </summary>
    Public Event DataEdited As IQATestDataView.DataEditedEventHandler Implements IQATestDataView.DataEdited

#End Region

End Class
End Namespace
