' Declares part of the EditorRATA Windows Forms user control, which implements IQATestEditor. Its
' Dispose override releases the component container before the base control. The rest declares
' toolstrip buttons, progress bars and separators, the embedded Rata1 control, string key
' constants and private state fields for the other members of the class to use. The progress
' delegate is kept once per thread rather than once per instance.
Imports Xceed.Grid
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.XmlMonPlan
Imports System.ComponentModel

Namespace Lantarel.Breeze.UI.Editors.QA

    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class EditorRATA
        Inherits System.Windows.Forms.UserControl
        Implements IQATestEditor

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes sure the base control still releases its own resources even
            ' when disposing the component container throws.
            Try
                ' Managed components are released only on an explicit Dispose call, where
                ' disposing is True. On the finalizer path they may already be collected, and
                ' components stays Nothing when it was never assigned.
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
        ''' WithEvents lets event handlers in the class attach to these controls through Handles
        ''' clauses.
        ''' </summary>
        Friend WithEvents tsbAddNode As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbDeleteNode As System.Windows.Forms.ToolStripButton
        Friend WithEvents tssepNode As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents tsbAddTestQual As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbDeleteTestQual As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbCalcLoadPercentages As System.Windows.Forms.ToolStripButton
        Friend WithEvents tssepTestQual As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents tsbDataCancel As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbAddNode2 As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbDeleteNode2 As System.Windows.Forms.ToolStripButton
        Friend WithEvents tspbDataProgress As System.Windows.Forms.ToolStripProgressBar
        Friend WithEvents tspbRATAsProgress As System.Windows.Forms.ToolStripProgressBar
        Friend WithEvents tsbRATAsCancel As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbCalcNode As System.Windows.Forms.ToolStripButton
        Friend WithEvents Rata1 As Lantarel.Breeze.UI.Editors.QA.RATA
        Friend WithEvents tsbLoad As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton

#Region "Properties"
#Region "Constants"

        ''' <summary>
        ''' String keys are kept as constants so every use shares one spelling, and renaming a key
        ''' needs a change here only.
        ''' </summary>
        Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
        Private Const MCONST_XGCFIELD_MID As String = "MID"
        Private Const MCONST_XGCFIELD_TESTRESULT As String = "TestResult"
        Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"

#End Region

        ''' <summary>
        ''' This is instance state shared across the partial class. Each field stays Nothing, or
        ''' False for mUsesCeDAR5, until some member assigns it.
        ''' </summary>
        Private mmpMonPlan As MonitoringPlan
        Private mdiDIWrapper As DIWrapper
        Private mUsesCeDAR5 As Boolean
        Private mbcngBreezeConfig As BreezeHourlyConfigDictionary
        Private memmInputs As InputOptions
        Private mtsdTestToCheck As TestSummaryData
        ' Each worker thread holds its own value, so concurrent loads do not share it.
        <ThreadStatic()> Private Shared mProgressPassing As ProgressReportingDelegate

#End Region

    End Class
End Namespace
