Namespace Lantarel.Breeze.UI.Editors.QA
Partial Class RATA
    Inherits UserControl
    Implements IQATestDataView

    ''' <summary>
    ''' Declared WithEvents, so any method in this partial class that names this field in a Handles
    ''' clause is attached to it automatically. Assigning a new object to the field moves those
    ''' handlers from the old object to the new one.
    ''' </summary>
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    ''' <summary>
    ''' None of these fields is created here. Each one stays Nothing until something assigns it, and
    ''' any member access before then throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents tsNodeNavigation As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpRATAElements As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlRATAElements As System.Windows.Forms.Panel
    Friend WithEvents pnlRATASummary As System.Windows.Forms.Panel
    Friend WithEvents fraRATASummaryData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpRATASummary As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlRATASummaryRight As System.Windows.Forms.Panel
    ''' <summary>
    ''' Like every field in this class, these text boxes are Friend. Any code in the same assembly
    ''' can read or overwrite their text directly, not just code in this class.
    ''' </summary>
    Friend WithEvents txtLoadDefaultWAF As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadStackArea As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadTValue As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadStdDeviation As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadRATAValue As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadAvgLoad As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A CheckBox exposes a Boolean Checked state rather than text, so code that reads this field
    ''' gets a flag instead of a string to parse.
    ''' </summary>
    Friend WithEvents chkLoadAPS As System.Windows.Forms.CheckBox
    Friend WithEvents lblLoadDefaultWAF As System.Windows.Forms.Label
    Friend WithEvents lblLoadStackArea As System.Windows.Forms.Label
    Friend WithEvents lblLoadAPS As System.Windows.Forms.Label
    Friend WithEvents lblLoadTValue As System.Windows.Forms.Label
    Friend WithEvents lblLoadStdDeviation As System.Windows.Forms.Label
    Friend WithEvents lblLoadMeanRATAValue As System.Windows.Forms.Label
    Friend WithEvents lblLoadAvgLoad As System.Windows.Forms.Label
    Friend WithEvents pnlRATASummaryLeft As System.Windows.Forms.Panel
    Friend WithEvents txtLoadCalcWAF As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadTraversePoints As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadStackDiam As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadConfidenceCoef As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadDiff As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadCEMValue As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadBAF As System.Windows.Forms.TextBox
    Friend WithEvents txtLoadRelativeAccuracy As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A ComboBox reports its choice through Text, SelectedItem or SelectedIndex. SelectedIndex is
    ''' -1 when nothing is chosen, so code reading these three boxes must allow for that case.
    ''' </summary>
    Friend WithEvents cmbLoadCO2O2Ref As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLoadOpLevel As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLoadRefMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblLoadCalcWAF As System.Windows.Forms.Label
    Friend WithEvents lblLoadTraversePoints As System.Windows.Forms.Label
    Friend WithEvents lblLoadCO2O2Reference As System.Windows.Forms.Label
    Friend WithEvents lblLoadRelativeAccuracy As System.Windows.Forms.Label
    Friend WithEvents lblLoadStackDiameter As System.Windows.Forms.Label
    Friend WithEvents lblLoadBAF As System.Windows.Forms.Label
    Friend WithEvents lblLoadConfidence As System.Windows.Forms.Label
    Friend WithEvents lblLoadMeanDiff As System.Windows.Forms.Label
    Friend WithEvents lblLoadCEMValue As System.Windows.Forms.Label
    Friend WithEvents lblLoadReferenceMethod As System.Windows.Forms.Label
    ''' <summary>
    ''' The name is used as declared, so any Handles clause or other reference must spell it exactly
    ''' this way.
    ''' </summary>
    Friend WithEvents lbLoadlOperatingLevel As System.Windows.Forms.Label
    Friend WithEvents pnlRunData As System.Windows.Forms.Panel
    Friend WithEvents fraRunData As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The DataRow and ColumnManagerRow fields declared with this grid are Xceed row objects. They
    ''' change what a grid shows only after they are added to a grid or assigned to one.
    ''' </summary>
    Friend WithEvents xceedRunGrid As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents pnlTestQualificationData As System.Windows.Forms.Panel
    Friend WithEvents fraTestQualificationData As System.Windows.Forms.GroupBox
    Friend WithEvents pnlTestOverview As System.Windows.Forms.Panel
    Friend WithEvents tlpTestOverview As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraTestSummary As System.Windows.Forms.GroupBox
    Friend WithEvents tlpTestSummaryMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlTestSummaryBottom As System.Windows.Forms.Panel
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    ''' <summary>
    ''' Despite its prefix, this is a TableLayoutPanel like the tlp fields, so it places its child
    ''' controls in rows and columns.
    ''' </summary>
    Friend WithEvents tplTestSummaryTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlTestSummaryLeft As System.Windows.Forms.Panel
End Class
End Namespace
