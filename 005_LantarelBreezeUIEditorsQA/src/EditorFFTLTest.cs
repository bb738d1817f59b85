/*
 * A WinForms editor that lists fuel flow-to-load QA test summaries in an upper grid and shows the
 * selected one below as an editable summary, a read-only baseline view or an hourly data grid; an
 * Evaluate mode swaps the upper grid to conflict descriptions. Setup or ChangeEmissionInputs
 * supplies the monitoring plan, input options and baselines and rebuilds the list. Create starts a
 * BackgroundWorker that loads emissions data, parses history documents, picks a baseline, builds
 * the test, and writes QA JSON and CSV documents to a run record; its completion handler adds the
 * result to the report list and reloads the grid. Each grid row's Tag holds a
 * QAUI_FFTL_RowTagData, which the toolbar handlers read and which RecalculateSummary updates when
 * exclusion toggles change. The toggle handlers share panel visibility and button enabling, so
 * together they must keep exactly one lower panel visible.
 */
#pragma warning disable IDE1006 // Naming Styles

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Lantarel.Breeze.EmissionsMain;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.OfficialData;
using Lantarel.Breeze.QACertMain;
using Lantarel.Breeze.ReportGen;
using Lantarel.Breeze.Shared;
using Lantarel.Breeze.UI.GasCodeEditor;
using Lantarel.Common.General;
using C7mDBIL;
using Microsoft.VisualBasic;
using static Microsoft.VisualBasic.Interaction;
using Lantarel.Common.PDFEngine;


namespace Lantarel.Breeze.UI.Editors.QA
{


	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
	public partial class EditorFFTLTest : UserControl, IQATestEditor
	{
		#region Constructor
		/// <summary>
		/// InitializeComponent has to run first, because every later step touches the controls it
		/// creates. The three lower panels are all docked Fill in the same parent, so only their
		/// visibility decides which one the user sees; the summary panel starts out visible. Both
		/// grids get their columns here once, and the checks grid starts in the test-list layout.
		/// </summary>
		public EditorFFTLTest()
		{
			InitializeComponent();
			// Sets the starting toolbar state: Delete is off until rows exist, the exclusion
			// toggles are hidden because null data is passed, and the progress and cancel items
			// stay hidden until a create runs.
			InitializeToolStripItems();

			pnlFFTLTestData.Visible = false;
			pnlFFTLTestData.Dock = DockStyle.Fill;

			pnlFFTLTestSummary.Visible = true;
			pnlFFTLTestSummary.Dock = DockStyle.Fill;

			pnlFFTLBaseline.Visible = false;
			pnlFFTLBaseline.Dock = DockStyle.Fill;

			pnlFFTLTopData.Visible = true;
			pnlFFTLTopData.Dock = DockStyle.Fill;

			// Only columns are built here; rows are added later by Setup through LoadTestGrid.
			InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
			InitializeFFTLDataGrid();
		}
		#endregion

		#region Data
		/// <summary>
		/// Column keys for the checks grid in its test-list layout. Cells are addressed by these
		/// keys, so a key's column must exist in the current layout before any cell is set.
		/// </summary>
		private const string MCONST_XGCFIELD_TESTID = "TestID";
		private const string MCONST_XGCFIELD_MID = "MID";
		private const string MCONST_XGCFIELD_TESTRESULT = "TestResult";

		/// <summary>
		/// This is the only column in the conflict layout.
		/// </summary>
		private const string MCONST_XGCFIELD_DESCRIPTION = "Description";

		/// <summary>
		/// Column keys for the hourly data grid, which LoadHourlyDataGrid reads and writes.
		/// </summary>
		private const string MCONST_XGCFIELD_TSTAMP = "TStamp";
		private const string MCONST_XGCFIELD_FLOWVALUE = "FlowValue";
		private const string MCONST_XGCFIELD_LOADVALUE = "LoadValue";
		private const string MCONST_XGCFIELD_ERROR = "Error";
		private const string MCONST_XGCFIELD_COFIRE = "CoFire";
		private const string MCONST_XGCFIELD_RAMPING = "Ramping";
		private const string MCONST_XGCFIELD_LOWLOAD = "LowLoad";

		/// <summary>
		/// Placeholder header rows, added when a grid has no data rows. The HeaderRows.Clear at the
		/// start of LoadTestGrid and LoadConflictGrid removes them again.
		/// </summary>
		private Xceed.Grid.TextRow MCONST_XGCROW_NOCHECKS = new Xceed.Grid.TextRow("No Fuel Flow-to-Load Tests Found");
		private Xceed.Grid.TextRow MCONST_XGCROW_NOCONFLICTS = new Xceed.Grid.TextRow("No Conflicts Found");

		/// <summary>
		/// Context that Setup and ChangeEmissionInputs provide. The load, create and recalculation
		/// paths all read it.
		/// </summary>
		private MonitoringPlan mmpMonPlan;
		private InputOptions memmInputs;
		/// <summary>
		/// Emissions report data cached from the last successful create and passed to the next
		/// worker, which then skips the long loading pipeline. Setup, ChangeEmissionInputs and a
		/// cancelled run reset it to null, so the next create loads the data again.
		/// </summary>
		private DPADictionary mdpaReportData;
		/// <summary>
		/// Assigned as the DataComparer of the hourly value columns, whose cells hold their numbers
		/// as strings.
		/// </summary>
		private QAUIUtilities.TextNumberComparer mComparer = new QAUIUtilities.TextNumberComparer();
		/// <summary>
		/// Baselines supplied by the caller. They are passed to each worker and compared in
		/// ChangeEmissionInputs to decide whether to reload.
		/// </summary>
		private List<TestSummary> mtsdBaselines;

		/// <summary>
		/// Three sources of tests, each holding row tag objects. LoadTestGrid lists the report,
		/// imported and created entries in that order, while QATests returns imported, report, then
		/// created. Completed creates are added to the report list.
		/// </summary>
		private List<QAUI_FFTL_RowTagData> mfqadImportedFFTLChecks = new List<QAUI_FFTL_RowTagData>();
		private List<QAUI_FFTL_RowTagData> mfqadReportFFTLChecks = new List<QAUI_FFTL_RowTagData>();
		private List<QAUI_FFTL_RowTagData> mfqadCreatedFFTLChecks = new List<QAUI_FFTL_RowTagData>();
		/// <summary>
		/// Row data currently open for evaluation or the hourly view. It is set from the selected
		/// row when Evaluate or Data is checked, and matched by reference when evaluation ends.
		/// </summary>
		private QAUI_FFTL_RowTagData? mFFTLTestToCheck;

		#region Background Workers
		/// <summary>
		/// Workers still in progress. A worker's completion is processed only while the worker is
		/// in this list, so removing a worker in Setup makes its result ignored.
		/// </summary>
		private List<BackgroundWorker> mBackGroundWorkers = new List<BackgroundWorker>();
		#endregion

		#region Background Worker Interfaces
		/// <summary>
		/// Per-row state stored in each grid row's Tag: the unit pipe and fuel system, the computed
		/// test summary and the baseline it used, the hourly series, and the three exclusion
		/// choices. The exclusion flags start true, the same values a newly created test is given.
		/// </summary>
		internal class QAUI_FFTL_RowTagData
		{
			internal IUnitStackPipe? UnitPipe;
			internal IMonitoringSystem? FuelSystem;
			internal TestSummary? CheckSummary;
			internal TestSummary? BaselineSummary;
			internal DPADictionary? Data;
			internal bool ExcludeCoFire = true;
			internal bool ExcludeRamping = true;
			internal bool ExcludeLowLoad = true;
		}

		/// <summary>
		/// Inputs handed to a background worker through RunWorkerAsync and read back from
		/// e.Argument in BGW_CreateFFTLChecksMain.
		/// </summary>
		internal class BGW_CreateFFTLArgs
		{
			internal MonitoringPlan MonitoringPlan;
			internal IUnitStackPipe UnitPipe;
			internal string MonitorID;
			internal InputOptions EmissionMainOptions;
			internal List<TestSummary>? Baselines;
			internal DPADictionary ReportData;

			internal BGW_CreateFFTLArgs() { }

			internal BGW_CreateFFTLArgs(MonitoringPlan mp, IUnitStackPipe up, string MID, InputOptions inputs, List<TestSummary> baselinelist, DPADictionary data)
			{
				MonitoringPlan = mp;
				UnitPipe = up;
				MonitorID = MID;
				EmissionMainOptions = inputs;
				Baselines = baselinelist;
				ReportData = data;
			}
		}

		/// <summary>
		/// Outcome the worker returns in e.Result. ErrorType starts as Failed in the worker and
		/// becomes None only on the success path. BreezeRunRecordId is kept so the worker can write
		/// the run's final status.
		/// </summary>
		internal class BGW_CreateFFTLResults
		{
			/// <summary>
			/// The completion handler shows a message box for ReportCreationError,
			/// HistoryParseError and BaselineDeterminationError; Failed has no case there.
			/// </summary>
			public enum FFTLCreateErrorType : int { None = 0, ReportCreationError = 1, HistoryParseError = 2, BaselineDeterminationError = 3, Failed = 4 }
			internal FFTLCreateErrorType ErrorType;
			internal DPADictionary? ReportData;
			internal QAUI_FFTL_RowTagData CheckData;
			internal Guid? BreezeRunRecordId;
		}
		#endregion
		#endregion

		#region Methods
		/// <summary>
		/// Selects which column layout InitializeFFTLCheckGrid builds for the upper grid.
		/// </summary>
		private enum GridDisplay
		{
			FFTLCheckTest = 0,
			FFTLCheckConflict = 1
		}

		#region Helper
		/// <summary>
		/// Initial toolbar state before any test is loaded or created.
		/// </summary>
		private void InitializeToolStripItems()
		{
			tsbDelete.Enabled = false;
			SetExclusionButtons(null);

			tsbChecksCancel.Visible = false;
			tspbChecksProgress.Visible = false;

			tsbSummaryCancel.Visible = false;
			tspbSummaryProgress.Visible = false;
		}

		/// <summary>
		/// Clears the upper grid and rebuilds its columns for the requested layout; rows are added
		/// separately by LoadTestGrid or LoadConflictGrid. Switching to FFTLCheckConflict replaces
		/// the test columns, so test-list rows can only be added after switching back.
		/// </summary>
		private void InitializeFFTLCheckGrid(GridDisplay displayType)
		{
			xgcFFTLChecks.Clear();
			xgcFFTLChecks.AllowCellNavigation = false;
			xgcFFTLChecks.SelectionMode = SelectionMode.One;
			xgcFFTLChecks.Trimming = StringTrimming.EllipsisCharacter;
			xgcFFTLChecks.ScrollBars = Xceed.Grid.GridScrollBars.Vertical;

			switch (displayType)
			{
				// Test-list layout: test number, monitoring system ID and result, all read-only
				// and 120 wide.
				case var @case when @case == GridDisplay.FFTLCheckTest:
					{
						var ColumnManagerRow = new Xceed.Grid.ColumnManagerRow();
						ColumnManagerRow.AllowCellNavigation = true;
						ColumnManagerRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center;
						ColumnManagerRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left;
						xgcFFTLChecks.FixedHeaderRows.Add(ColumnManagerRow);

						Xceed.Grid.Column column;

						column = new Xceed.Grid.Column(MCONST_XGCFIELD_TESTID);
						column.Title = "Test ID";
						column.ReadOnly = true;
						column.Width = 120;
						xgcFFTLChecks.Columns.Add(column);

						column = new Xceed.Grid.Column(MCONST_XGCFIELD_MID);
						column.Title = "System ID";
						column.ReadOnly = true;
						column.Width = 120;
						xgcFFTLChecks.Columns.Add(column);

						column = new Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT);
						column.Title = "Test Result";
						column.ReadOnly = true;
						column.Width = 120;

						xgcFFTLChecks.Columns.Add(column);

						break;
					}
				// Conflict layout: one 300-wide, word-wrapped description column, so long messages
				// show in full instead of being trimmed.
				case var case1 when case1 == GridDisplay.FFTLCheckConflict:
					{
						var ColumnManagerRow = new Xceed.Grid.ColumnManagerRow();
						ColumnManagerRow.AllowCellNavigation = true;
						ColumnManagerRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center;
						ColumnManagerRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left;
						xgcFFTLChecks.FixedHeaderRows.Add(ColumnManagerRow);

						Xceed.Grid.Column column;

						column = new Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION);
						column.Title = MCONST_XGCFIELD_DESCRIPTION;
						column.ReadOnly = true;
						column.Width = 300;
						column.Trimming = StringTrimming.Word;
						column.ClipPartialLine = false;
						column.WordWrap = true;
						xgcFFTLChecks.Columns.Add(column);

						break;
					}
			}
		}

		/// <summary>
		/// Builds the hourly grid's columns once; LoadHourlyDataGrid only clears and adds rows. The
		/// timestamp column is typed DateTime and shown to the hour. The flow, load and difference
		/// columns hold strings so that NOT QA can appear, and the three flag columns are bool.
		/// </summary>
		private void InitializeFFTLDataGrid()
		{
			xgcFFTLHourlyData.Clear();
			xgcFFTLHourlyData.AllowCellNavigation = false;
			xgcFFTLHourlyData.SelectionMode = SelectionMode.One;
			xgcFFTLHourlyData.Trimming = StringTrimming.EllipsisCharacter;
			xgcFFTLHourlyData.ScrollBars = Xceed.Grid.GridScrollBars.Vertical;

			var ColumnManagerRow = new Xceed.Grid.ColumnManagerRow();
			ColumnManagerRow.AllowCellNavigation = true;
			ColumnManagerRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center;
			ColumnManagerRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left;
			xgcFFTLHourlyData.FixedHeaderRows.Add(ColumnManagerRow);

			Xceed.Grid.Column column;

			// A timestamp of 2021-03-05 14:00 is shown as 2021/03/05 14.
			column = new Xceed.Grid.Column(MCONST_XGCFIELD_TSTAMP, typeof(DateTime));
			column.FormatSpecifier = "yyyy/MM/dd HH";
			column.Title = "Time";
			column.ReadOnly = true;
			column.Width = 120;
			xgcFFTLHourlyData.Columns.Add(column);

			// ChangeHourlyColTitles replaces this title and the Load title with unit-specific
			// text.
			column = new Xceed.Grid.Column(MCONST_XGCFIELD_FLOWVALUE);
			column.Title = "Value";
			column.ReadOnly = true;
			column.Width = 100;
			column.DataComparer = mComparer;
			xgcFFTLHourlyData.Columns.Add(column);

			column = new Xceed.Grid.Column(MCONST_XGCFIELD_LOADVALUE);
			column.Title = "Load";
			column.ReadOnly = true;
			column.Width = 100;
			column.DataComparer = mComparer;
			xgcFFTLHourlyData.Columns.Add(column);

			column = new Xceed.Grid.Column(MCONST_XGCFIELD_ERROR);
			column.Title = "% Diff";
			column.ReadOnly = true;
			column.Width = 100;
			column.DataComparer = mComparer;
			xgcFFTLHourlyData.Columns.Add(column);

			column = new Xceed.Grid.Column(MCONST_XGCFIELD_COFIRE, typeof(bool));
			column.Title = "Cofiring";
			column.ReadOnly = true;
			column.Width = 60;
			xgcFFTLHourlyData.Columns.Add(column);

			column = new Xceed.Grid.Column(MCONST_XGCFIELD_RAMPING, typeof(bool));
			column.Title = "Ramping";
			column.ReadOnly = true;
			column.Width = 60;
			xgcFFTLHourlyData.Columns.Add(column);

			column = new Xceed.Grid.Column(MCONST_XGCFIELD_LOWLOAD, typeof(bool));
			column.Title = "Low Load";
			column.ReadOnly = true;
			column.Width = 60;
			xgcFFTLHourlyData.Columns.Add(column);
		}
		#endregion

		/// <summary>
		/// Entry point when the editor receives a plan. It detaches any running create workers,
		/// stores the context, resets the toggles and the cached report data, then clears all test
		/// lists and rebuilds the grid. If the input options or the plan is null, it raises a
		/// severe message, shows an empty grid and disables the whole control.
		/// </summary>
		public void Setup(MonitoringPlan mpMonPlan, InputOptions emmInputs, List<TestSummary> tsdBaselines)
		{
			//cancel any currently running background workers.
			if (mBackGroundWorkers.Count > 0)
			{
				// Each pending worker loses its completed, progress and work handlers and leaves
				// the list, so its eventual completion no longer updates this control. CancelAsync
				// is not called here.
				while (mBackGroundWorkers.Count > 0)
				{
					BackgroundWorker bwToKill = mBackGroundWorkers[0];

					bwToKill.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(BGW_CreateFFTLChecksComplete);
					bwToKill.ProgressChanged -= new ProgressChangedEventHandler(BGW_CreateFFTLChecksProgress);
					bwToKill.DoWork -= new DoWorkEventHandler(BGW_CreateFFTLChecksMain);
					tsbSummaryCancel.Click -= new EventHandler(BGW_CreateFFTLChecksCancel);

					mBackGroundWorkers.Remove(bwToKill);
				}
				// Restores the progress items, Create button and cursor that a running create had
				// changed.
				tsbSummaryCancel.Visible = false;
				tspbSummaryProgress.Visible = false;

				tsbCreate.Enabled = true;
				Cursor = Cursors.Default;
			}

			mmpMonPlan = mpMonPlan;
			memmInputs = emmInputs;
			mtsdBaselines = tsdBaselines;
			mdpaReportData = null;

			// If a toggle was checked, unchecking it runs the else branch of its CheckStateChanged
			// handler, which brings back the summary panel and, for Evaluate, the test-list
			// layout, before the lists are cleared below.
			tsbEvaluate.CheckState = CheckState.Unchecked;
			tsbData.CheckState = CheckState.Unchecked;
			tsbBaseline.CheckState = CheckState.Unchecked;

			// Input options are checked before the plan; if either is missing, the control is left
			// disabled.
			if (memmInputs == null)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0030", "Cannot load FFTL editor, emission input options not supplied.");
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
				FftlCheck.MonitorPlan = null;
				FftlCheck.QATestSummaryData = null;
				Enabled = false;
				return;
			}

			if (mmpMonPlan == null)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0031", "Cannot load FFTL editor, Monitoring Plan is not supplied.");
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
				FftlCheck.QATestSummaryData = null;
				Enabled = false;
				return;
			}

			// The editors and the evaluated row are cleared before LoadTestGrid, so stale
			// summaries do not stay on screen. With every list empty, the grid shows the no-tests
			// row.
			mfqadImportedFFTLChecks.Clear();
			mfqadReportFFTLChecks.Clear();
			mfqadCreatedFFTLChecks.Clear();
			mFFTLTestToCheck = null;
			FftlCheck.QATestSummaryData = null;
			FftlBase.QATestSummaryData = null;
			xgcFFTLChecks.DataRows.Clear();
			LoadTestGrid();
		}

		/// <summary>
		/// Applies new input options and baselines to an editor that is already set up, and
		/// rebuilds the list only when something identifying the data has changed. Report data is
		/// always dropped, so the next create reloads emissions data even when the list is kept.
		/// </summary>
		public void ChangeEmissionInputs(InputOptions emmInputs, List<TestSummary> tsdBaselines)
		{
			//check for changes and update accordingly
			bool vReload = false;

			mdpaReportData = null;

			tsbEvaluate.CheckState = CheckState.Unchecked;
			tsbData.CheckState = CheckState.Unchecked;
			tsbBaseline.CheckState = CheckState.Unchecked;

			// Unlike Setup, this branch does not return: the baseline comparison and the plan
			// check still run, and memmInputs keeps its previous value.
			if (emmInputs == null)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0032", "Cannot load Fuel Flow-to-Load editor, emission input options not supplied.");
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
				FftlCheck.QATestSummaryData = null;
				FftlBase.QATestSummaryData = null;
				Enabled = false;
			}
			else
			{
				// A reload is needed when ORIS, UnitID, FirstDateInQuarter or SQLSiteID differs;
				// null and empty strings count as equal for the unit and site. Example: same ORIS
				// and unit but a quarter start one quarter later sets vReload.
				if (!(memmInputs.ORIS == emmInputs.ORIS && (memmInputs.UnitID ?? "") == (emmInputs.UnitID ?? "") && memmInputs.FirstDateInQuarter == emmInputs.FirstDateInQuarter && (memmInputs.SQLSiteID ?? "") == (emmInputs.SQLSiteID ?? "")))
					vReload = true;
				memmInputs = emmInputs;
			}

			// A reload is forced when exactly one of the old and new baseline lists is null. When
			// both exist, a reload happens only if some new entry is not in the old list; removing
			// entries alone does not trigger one, so old {A,B} and new {A} keeps the current
			// tests.
			if ((tsdBaselines == null ^ mtsdBaselines == null))
			{
				vReload = true;
			}
			else if ((tsdBaselines != null & mtsdBaselines != null))
			{
				foreach (var tsdTmp in tsdBaselines)
				{
					if (!mtsdBaselines.Contains(tsdTmp))
						vReload = true;
				}
			}

			mtsdBaselines = tsdBaselines;

			// This check runs after the inputs are stored, so a missing plan disables the control
			// even when nothing else changed.
			if (mmpMonPlan == null)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0033", "Cannot load Fuel Flow-to-Load editor, Monitoring Plan is not supplied.");
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
				FftlCheck.QATestSummaryData = null;
				FftlBase.QATestSummaryData = null;
				Enabled = false;
				return;
			}

			// Same reset-and-reload sequence as in Setup.
			if (vReload)
			{
				mfqadImportedFFTLChecks.Clear();
				mfqadReportFFTLChecks.Clear();
				mfqadCreatedFFTLChecks.Clear();
				mFFTLTestToCheck = null;
				FftlCheck.QATestSummaryData = null;
				FftlBase.QATestSummaryData = null;
				xgcFFTLChecks.DataRows.Clear();
				LoadTestGrid();
			}
		}

		/// <summary>
		/// Fills the upper grid from the report, imported and created lists, in that order,
		/// skipping entries without a summary, and then selects the last row. Rows are appended
		/// here, so callers clear DataRows first; header rows are cleared here to drop an earlier
		/// placeholder. Afterwards the editors show the last row's summary and baseline, and the
		/// toolbar items are enabled according to that row's data.
		/// </summary>
		private void LoadTestGrid()
		{
			int intTests;

			intTests = 0;

			xgcFFTLChecks.HeaderRows.Clear();

			if (mfqadReportFFTLChecks != null)
			{
				foreach (QAUI_FFTL_RowTagData qadTmp in mfqadReportFFTLChecks)
				{
					if (qadTmp.CheckSummary is not null)
					{
						var xrNextRow = xgcFFTLChecks.DataRows.AddNew();
						xrNextRow.Tag = qadTmp;
						xrNextRow.Cells[MCONST_XGCFIELD_TESTID].Value = qadTmp.CheckSummary.TestNumber;
						xrNextRow.Cells[MCONST_XGCFIELD_MID].Value = qadTmp.CheckSummary.MonitoringSystemId;
						// A result code of None is shown as an empty cell instead of the enum
						// name.
						if (qadTmp.CheckSummary.TestResultCode != TestSummaryTestResultCodeType.None)
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = qadTmp.CheckSummary.TestResultCode.ToString();
						else
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = "";
						xrNextRow.IsSelected = false;
						intTests += 1;
						xrNextRow.EndEdit();
					}
				}
			}

			if (mfqadImportedFFTLChecks != null)
			{
				foreach (QAUI_FFTL_RowTagData qadTmp in mfqadImportedFFTLChecks)
				{
					if (qadTmp.CheckSummary is not null)
					{
						var xrNextRow = xgcFFTLChecks.DataRows.AddNew();
						xrNextRow.Tag = qadTmp;
						xrNextRow.Cells[MCONST_XGCFIELD_TESTID].Value = qadTmp.CheckSummary.TestNumber;
						xrNextRow.Cells[MCONST_XGCFIELD_MID].Value = qadTmp.CheckSummary.MonitoringSystemId;
						if (qadTmp.CheckSummary.TestResultCode != TestSummaryTestResultCodeType.None)
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = qadTmp.CheckSummary.TestResultCode.ToString();
						else
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = "";
						xrNextRow.IsSelected = false;
						intTests += 1;
						xrNextRow.EndEdit();
					}
				}
			}

			if (mfqadCreatedFFTLChecks != null)
			{
				foreach (QAUI_FFTL_RowTagData qadTmp in mfqadCreatedFFTLChecks)
				{
					if (qadTmp.CheckSummary is not null)
					{
						var xrNextRow = xgcFFTLChecks.DataRows.AddNew();
						xrNextRow.Tag = qadTmp;
						xrNextRow.Cells[MCONST_XGCFIELD_TESTID].Value = qadTmp.CheckSummary.TestNumber;
						xrNextRow.Cells[MCONST_XGCFIELD_MID].Value = qadTmp.CheckSummary.MonitoringSystemId;
						if (qadTmp.CheckSummary.TestResultCode != TestSummaryTestResultCodeType.None)
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = qadTmp.CheckSummary.TestResultCode.ToString();
						else
							xrNextRow.Cells[MCONST_XGCFIELD_TESTRESULT].Value = "";
						xrNextRow.IsSelected = false;
						intTests += 1;
						xrNextRow.EndEdit();
					}
				}
			}

			// With no rows, the grid shows the placeholder header, both editors are emptied, and
			// every action except Create is disabled.
			if (intTests == 0)
			{
				xgcFFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCHECKS);
				FftlCheck.QATestSummaryData = null;
				FftlBase.QATestSummaryData = null;
				tsbDelete.Enabled = false;
				tsbEvaluate.Enabled = false;
				tsbData.Enabled = false;
				tsbBaseline.Enabled = false;
				SetExclusionButtons(null);
			}
			else
			{
				//clear any selected rows and set to last row for selection
				for (int vX = 0, loopTo = xgcFFTLChecks.DataRows.Count - 2; vX <= loopTo; vX++)
					xgcFFTLChecks.DataRows[vX].IsSelected = false;
				// The loop above deselects every row except the last, and the last row (the final
				// entry of the last non-empty list) becomes current. Example: with three rows,
				// indexes 0 and 1 are deselected and row 2 is made current and selected.
				xgcFFTLChecks.CurrentRow = xgcFFTLChecks.DataRows[xgcFFTLChecks.DataRows.Count - 1];
				if (xgcFFTLChecks.CurrentRow.CanBeSelected)
					xgcFFTLChecks.CurrentRow.IsSelected = true;
				// The buttons follow what the row holds: Evaluate needs a summary, Data needs the
				// hourly series, and Baseline needs a baseline summary.
				var qadTmp = xgcFFTLChecks.CurrentRow.Tag as QAUI_FFTL_RowTagData;
				if (qadTmp != null)
				{
					FftlCheck.QATestSummaryData = qadTmp.CheckSummary;
					FftlBase.QATestSummaryData = qadTmp.BaselineSummary;
					tsbEvaluate.Enabled = FftlCheck.QATestSummaryData != null;
					tsbData.Enabled = qadTmp.Data != null;
					tsbBaseline.Enabled = FftlBase.QATestSummaryData != null;
					SetExclusionButtons(qadTmp);
				}
				else
				{
					FftlCheck.QATestSummaryData = null;
					FftlBase.QATestSummaryData = null;
					tsbEvaluate.Enabled = false;
					tsbData.Enabled = false;
					tsbBaseline.Enabled = false;
					SetExclusionButtons(qadTmp);
				}
				// Delete stays enabled whenever any row exists, even if that row's tag is missing.
				tsbDelete.Enabled = true;
			}
		}

		/// <summary>
		/// Sets the hourly grid's flow and load column titles from the baseline units. The order of
		/// choice is: no baseline, or a GHR unit of None, gives generic titles; otherwise a set
		/// flow-to-load unit wins, and then a set GHR unit. WriteFFTLHourlyInputDataToCSV uses the
		/// same order of choice for its header.
		/// </summary>
		private void ChangeHourlyColTitles(FuelFlowToLoadBaseline? @base)
		{
			var xccFlow = xgcFFTLHourlyData.Columns[MCONST_XGCFIELD_FLOWVALUE];
			var xccLoad = xgcFFTLHourlyData.Columns[MCONST_XGCFIELD_LOADVALUE];

			//default to load MW, fuel hscf column headers here...
			if (@base is null || @base.GhrUnitsOfMeasureCode == GHRUnitsOfMeasureCodeType.None)
			{
				xccFlow.Title = "Value";
				xccLoad.Title = "Load";
				return;
			}
			else if (@base.FuelFlowToLoadUnitsOfMeasureCode != FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None)
			{
				// Example: SCF_MW titles the columns Fuel hscf and Load MW.
				switch (@base.FuelFlowToLoadUnitsOfMeasureCode)
				{
					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None:
						{
							xccFlow.Title = "Value";
							xccLoad.Title = "Load";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MW:
						{
							xccFlow.Title = "Fuel hscf";
							xccLoad.Title = "Load MW";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_klb:
						{
							xccFlow.Title = "Fuel hscf";
							xccLoad.Title = "Load klb";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_MW:
						{
							xccFlow.Title = "Fuel lb";
							xccLoad.Title = "Load MW";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_klb:
						{
							xccFlow.Title = "Fuel lb";
							xccLoad.Title = "Load klb";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_MW:
						{
							xccFlow.Title = "Fuel gal";
							xccLoad.Title = "Load MW";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_klb:
						{
							xccFlow.Title = "Fuel gal";
							xccLoad.Title = "Load klb";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MMBTU:
						{
							xccFlow.Title = "Fuel hscf";
							xccLoad.Title = "Load mmBtu";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_MMBTU:
						{
							xccFlow.Title = "Fuel lb";
							xccLoad.Title = "Load mmBtu";
							break;
						}

					case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_MMBTU:
						{
							xccFlow.Title = "Fuel gal";
							xccLoad.Title = "Load mmBtu";
							break;
						}
				}
				return;
			}
			else if (@base.GhrUnitsOfMeasureCode != GHRUnitsOfMeasureCodeType.None)
			{
				// Reached only when the flow-to-load unit is None and a GHR unit is set. Example:
				// BTU_KW gives Fuel mmBtu and Load MW.
				switch (@base.GhrUnitsOfMeasureCode)
				{
					case GHRUnitsOfMeasureCodeType.None:
						{
							xccFlow.Title = "Value";
							xccLoad.Title = "Load";
							break;
						}

					case GHRUnitsOfMeasureCodeType.BTU_kBTU:
						{
							xccFlow.Title = "Fuel mmBtu";
							xccLoad.Title = "Load mmBtu";
							break;
						}

					case GHRUnitsOfMeasureCodeType.BTU_KW:
						{
							xccFlow.Title = "Fuel mmBtu";
							xccLoad.Title = "Load MW";
							break;
						}

					case GHRUnitsOfMeasureCodeType.BTU_lb:
						{
							xccFlow.Title = "Fuel mmBtu";
							xccLoad.Title = "Load klb";
							break;
						}
				}
			}
			else
			{
				xccFlow.Title = "Value";
				xccLoad.Title = "Load";
			}
			return;
		}

		/// <summary>
		/// Fills the hourly grid for mFFTLTestToCheck from its DPADictionary, looking up each
		/// series by a key built from OrisCode, the unit pipe ID, the fuel code and the parameter.
		/// It returns early and leaves the old rows in place when there is no test or no data. When
		/// data is present, the grid is cleared and the titles are updated even if the load series
		/// turns out to be missing.
		/// </summary>
		private void LoadHourlyDataGrid()
		{
			if (mFFTLTestToCheck == null)
				return;
			if (mFFTLTestToCheck.Data == null)
				return;

			// A series whose entry cannot be cast to the requested type becomes null through the
			// as cast. Only the load series is null-checked before the loop, so the other series
			// must be present whenever load data exists.
			var dpanFFTLFuel = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.FuelFlow)) as DPANumeric<TermiteDecimal>;
			var dpanFFTLModc = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.FuelFlowMODC)) as DPANumeric<TermiteDecimal>;
			var dpanFFTLError = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.PercentDifference)) as DPANumeric<TermiteDecimal>;
			var dpanFFTLLoad = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.TargetLoad)) as DPANumeric<TermiteDecimal>;
			var dpabCoFireFlags = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.CofirePulseExclusion)) as DPA<bool>;
			var dpabRampingFlags = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.HourRampingExclusion)) as DPA<bool>;
			var dpabLowLoadFlags = mFFTLTestToCheck.Data.get_ItemOrNothing(DataPrep_FFTLCheck.AssembleFFTLDataKey(mmpMonPlan.OrisCode, mFFTLTestToCheck.UnitPipe.Id_, mFFTLTestToCheck.FuelSystem.FuelCode, DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.LowLoadExclusion)) as DPA<bool>;
			xgcFFTLHourlyData.DataRows.Clear();
			// Titles come from the first baseline record of the baseline summary, or are generic
			// when there is none.
			if (mFFTLTestToCheck.BaselineSummary is not null && mFFTLTestToCheck.BaselineSummary.FuelFlowToLoadBaselineData.Count > 0)
				ChangeHourlyColTitles(mFFTLTestToCheck.BaselineSummary.FuelFlowToLoadBaselineData[0]);
			else
				ChangeHourlyColTitles(null);
			// Without a load series, no rows are added, but the grid has already been cleared.
			if (dpanFFTLLoad is null)
				return;
			// One pass per index of the load series. The other series are read at the same index,
			// so they must cover the same hours.
			for (int idx = 0, loopTo = dpanFFTLLoad.Count - 1; idx <= loopTo; idx++)
			{
				var dtTmp = dpanFFTLLoad.TimestampForIndex(idx);
				// The FuelFlowMODC value decides each row. An hour with no value is skipped
				// entirely; zero shows the fuel flow, or NOT QA if the flow is absent; any other
				// value shows NOT QA. Example: MODC 0 with flow 125.4 shows 125.4, while MODC 1
				// shows NOT QA whatever the flow.
				var dcdValue = dpanFFTLModc.GetValue(idx);
				if (dcdValue.HasValue)
				{
					var xrTmp = xgcFFTLHourlyData.DataRows.AddNew();
					xrTmp.Cells[MCONST_XGCFIELD_TSTAMP].Value = dtTmp;
					if (dcdValue.GetValueOrDefault() == decimal.Zero)
					{
						var valueFFTLFuel = dpanFFTLFuel.GetValue(idx);
						xrTmp.Cells[MCONST_XGCFIELD_FLOWVALUE].Value = valueFFTLFuel.HasValue ? valueFFTLFuel.GetValueOrDefault().ToString() : "NOT QA";
					}
					else
						xrTmp.Cells[MCONST_XGCFIELD_FLOWVALUE].Value = "NOT QA";
					xrTmp.Cells[MCONST_XGCFIELD_LOADVALUE].Value = dpanFFTLLoad.GetValue(idx).GetValueOrDefault().ToString();
					// A missing percent difference is shown as NOT QA, whereas a missing load is
					// shown as the default value.
					var valueFFTLError = dpanFFTLError.GetValue(idx);
					xrTmp.Cells[MCONST_XGCFIELD_ERROR].Value = valueFFTLError.HasValue ? valueFFTLError.GetValueOrDefault().ToString() : "NOT QA";
					xrTmp.Cells[MCONST_XGCFIELD_COFIRE].Value = dpabCoFireFlags.GetValue(idx);
					xrTmp.Cells[MCONST_XGCFIELD_RAMPING].Value = dpabRampingFlags.GetValue(idx);
					xrTmp.Cells[MCONST_XGCFIELD_LOWLOAD].Value = dpabLowLoadFlags.GetValue(idx);
					xrTmp.EndEdit();
				}
			}
		}

		/// <summary>
		/// Builds the conflict list for mFFTLTestToCheck. Its summary and baseline are passed as
		/// one-element lists to CheckFFTLAnalysis, which fills lstFFTLTests, and each conflict's
		/// description becomes a row. Rows are appended, so the caller clears the grid first; with
		/// no test or no conflicts, the no-conflicts header row is shown.
		/// </summary>
		private void LoadConflictGrid()
		{
			var lstFFTLTests = new List<DataCheck_FFTLCommon.FFTLConflicts>();
			if (mFFTLTestToCheck != null)
			{
				var lstTmpTest = new List<TestSummary>() { mFFTLTestToCheck.CheckSummary };
				var lstTmpBase = new List<TestSummary>() { mFFTLTestToCheck.BaselineSummary };
				DataCheck_FFTLCheck.CheckFFTLAnalysis(mmpMonPlan, lstTmpTest, lstTmpBase, lstFFTLTests);
			}

			int intConflicts = 0;
			// Removes a placeholder left by an earlier load before new rows are counted.
			xgcFFTLChecks.HeaderRows.Clear();
			foreach (var ffcTmp in lstFFTLTests)
			{
				var xrNextRow = xgcFFTLChecks.DataRows.AddNew();
				xrNextRow.Cells[MCONST_XGCFIELD_DESCRIPTION].Value = ffcTmp.Description;
				intConflicts += 1;
				xrNextRow.EndEdit();
			}
			if (intConflicts == 0)
				xgcFFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS);
		}
		#endregion

		#region Test Create Events
		/// <summary>
		/// Asks the user for a fuel flowmeter system and starts a create for it; if the selection
		/// returns null, nothing happens.
		/// </summary>
		private void tsbCreate_Click(object sender, EventArgs e)
		{
			DateTime? dtmLastDay = null;

			//prompt for Monitoring System
			if (memmInputs != null)
			{
				// The last date of the quarter that begins at FirstDateInQuarter is passed to the
				// system selection; without input options, null is passed instead.
				dtmLastDay = CalendarRoutines.GetLastDateTimeInQuarter(memmInputs.FirstDateInQuarter);
			}

			var ussTmp = QAUIUtilities.SelectFuelSystem(mmpMonPlan, dtmLastDay, fuelflowmetersonly: true);
			//fill in report options, first date will be lastdateinquarter - 8 quarter - 1st day in current quarter, last date will be just before first date of reportinginput data.
			if (ussTmp != null)
			{
				CreateFFTLCheck(ussTmp);
			}
		}

		/// <summary>
		/// Locks the toolbar, shows the progress and cancel items, and starts one BackgroundWorker
		/// with the plan, system, inputs, baselines and cached report data as arguments. The worker
		/// joins mBackGroundWorkers before it starts, which BGW_CreateFFTLChecksComplete requires
		/// in order to accept its result. The toolbar is unlocked again only in the completion
		/// handler.
		/// </summary>
		private void CreateFFTLCheck(QAUIUtilities.MonSysUSP_Selection monsys)
		{
			Cursor = Cursors.WaitCursor;
			tsbNext.Enabled = false;
			tsbPrevious.Enabled = false;
			tsbEvaluate.Enabled = false;
			tsbData.Checked = false;
			tsbData.Enabled = false;
			tsbBaseline.Checked = false;
			tsbBaseline.Enabled = false;
			SetExclusionButtons(null);
			tsbDelete.Enabled = false;
			tsbCreate.Enabled = false;

			tsbChecksCancel.Visible = true;
			tspbChecksProgress.Value = 0;
			tspbChecksProgress.Visible = true;

			FftlCheck.QATestSummaryData = null;
			FftlBase.QATestSummaryData = null;

			if (monsys != null)
			{
				var bwNew = new BackgroundWorker();
				bwNew.WorkerReportsProgress = true;
				bwNew.WorkerSupportsCancellation = true;
				mBackGroundWorkers.Add(bwNew);
				bwNew.DoWork += new DoWorkEventHandler(BGW_CreateFFTLChecksMain);
				bwNew.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BGW_CreateFFTLChecksComplete);
				bwNew.ProgressChanged += new ProgressChangedEventHandler(BGW_CreateFFTLChecksProgress);
				// The cancel handler is attached once per worker here and detached in the
				// completion handler.
				tsbChecksCancel.Click += new EventHandler(BGW_CreateFFTLChecksCancel);
				// mdpaReportData is passed so that a create following a successful one reuses the
				// emissions data that was already loaded.
				var bwArgs = new BGW_CreateFFTLArgs(mp: mmpMonPlan, up: monsys.UnitStackPipe, MID: monsys.MonitorSystem.MonitoringSystemId, inputs: memmInputs, baselinelist: mtsdBaselines, data: mdpaReportData);
				bwNew.RunWorkerAsync(bwArgs);
			}
		}

		/// <summary>
		/// Runs on the worker thread. It opens database connections, creates the run record and
		/// marks it in progress, loads quarterly emissions data unless it is cached, parses history
		/// documents, picks a baseline, builds the test summary and hourly series, adds a due-date
		/// comment, and stores QA JSON and CSV documents on the run record. The outcome goes back
		/// in e.Result; setting e.Cancel makes the completion handler treat the run as cancelled.
		/// Exceptions not handled inside are caught at the end and only raised as messages.
		/// </summary>
		private void BGW_CreateFFTLChecksMain(object sender, DoWorkEventArgs e)
		{
			var bwSender = sender as BackgroundWorker;
			var bwArgs = e.Argument as BGW_CreateFFTLArgs;
			var bwReturn = new BGW_CreateFFTLResults();
			// Starts as Failed, so any early exit reports failure.
			bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.Failed;
			HistoryDocContainer hdcTmpHistory = null;
			// Tracks whether every step so far has succeeded; each later step runs only while it
			// is true and no cancel is pending.
			bool bCreateParsed = true;

			try
			{
				// A missing sender or missing arguments returns the Failed result at once.
				if (bwSender == null | bwArgs == null)
				{
					e.Result = bwReturn;
					return;
				}

				//set-up the breeze run record
				bwSender.ReportProgress(1, "Setting up database connections");
				// All connection strings come from the input options; a null result raises an
				// error and returns the Failed result.
				var mainDB = DbilHelperMethods.GetDbilMain("BUIQA-0220", bwArgs.EmissionMainOptions.SQLSiteID, bwArgs.EmissionMainOptions.SQLConfigConnection, bwArgs.EmissionMainOptions.SQLDataConnection, bwArgs.EmissionMainOptions.SQLShortTermDataConnection, bwArgs.EmissionMainOptions.SQLRealtimeConnection, bwArgs.EmissionMainOptions.SQLBreezeConnection);
				try
				{
					if (mainDB is null)
					{
						MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0221", "Cannot set up database connections; cannot set up DBIL");
						e.Result = bwReturn;
						return;
					}

					// Creates the run record for this site, ORIS, unit and quarter. An empty ID
					// cancels the run. The ID is copied into the result so the final status can be
					// written later.
					if (!bwSender.CancellationPending & bCreateParsed)
					{
						bwSender.ReportProgress(2);

						//create the breeze run record
						bwArgs.EmissionMainOptions.BreezeRunRecordId = mainDB.CedarDBBreeze.CreateBreezeRunRecord(bwArgs.EmissionMainOptions.SQLSiteID, bwArgs.EmissionMainOptions.ORIS, bwArgs.EmissionMainOptions.UnitID, bwArgs.EmissionMainOptions.FirstDateInQuarter, null, "QA_FF2LTST", "") ?? Guid.Empty;
						if (bwArgs.EmissionMainOptions.BreezeRunRecordId == Guid.Empty)
						{
							e.Cancel = true;
							bCreateParsed = false;
						}

						bwReturn.BreezeRunRecordId = bwArgs.EmissionMainOptions.BreezeRunRecordId;
						if (bwArgs.EmissionMainOptions.BreezeRunRecordId != Guid.Empty & !string.IsNullOrWhiteSpace(bwArgs.EmissionMainOptions.LogDocName))
						{
							//create log document record
							var docRecID = mainDB.CedarDBBreeze.CreateBreezeRunDocumentRecord(bwArgs.EmissionMainOptions.SQLSiteID, bwArgs.EmissionMainOptions.BreezeRunRecordId, "LOG", bwArgs.EmissionMainOptions.LogDocName, "text/plain", string.Empty) ?? Guid.Empty;
						}
					}

					if (!bwSender.CancellationPending & bCreateParsed)
					{
						bwSender.ReportProgress(4, "Updating BreezeRun record...");
						// Marks the run as in progress before the long loading steps; a failed
						// update cancels the run.
						if (!WriteRunResultToRunRecord(mainDB, bwArgs.EmissionMainOptions.SQLSiteID, bwArgs.EmissionMainOptions.BreezeRunRecordId, "INPROGRESS"))
						{
							e.Cancel = true;
							bCreateParsed = false;
						}
					}

					// The full emissions pipeline runs only when no report data was cached;
					// otherwise the else branch returns the cached data, and history documents are
					// parsed below.
					if (!bwSender.CancellationPending & bCreateParsed && bwArgs.ReportData == null)
					{
						//this is required, as some stuff is not loaded during preparer_DuringProcessEmissionData.  Should move more stuff to that step later.
						Lantarel.Breeze.EmissionsMain.Main mainEMM = null;
						mainEMM = new Lantarel.Breeze.EmissionsMain.Main();
						mainEMM.SetInputOptions(bwArgs.EmissionMainOptions);
						try
						{
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(12, "Loading CeDAR...");
								// Each step's result is ANDed into bCreateParsed, and a false
								// result sets e.Cancel, so the remaining steps are skipped.
								// Progress rises from 12 to 64 along the pipeline.
								bCreateParsed = mainEMM.Step01_LoadCedarDI() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(15, "Loading monitor plan...");
								bCreateParsed = mainEMM.Step02_LoadMonPlan() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(16, "Verifying input options...");
								bCreateParsed = mainEMM.Step03_VerifyInputOptions() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(16, "Copying input options...");
								bCreateParsed = mainEMM.Step04_CopyInputOptions() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(17, "Loading Breeze hourly configuration...");
								// On success, the ReportsAcidRainProgram_ value of the loaded plan
								// is copied into the plan carried in the arguments.
								bCreateParsed = mainEMM.Step05_LoadBreezeHourlyConfig() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
								else
									bwArgs.MonitoringPlan.ReportsAcidRainProgram_ = mainEMM.MonPlan.ReportsAcidRainProgram_;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(20, "Loading raw hourly data...");
								bCreateParsed = mainEMM.Step06_ImportRawHourlyData() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(50, "Preparing unit hourly data...");
								bCreateParsed = mainEMM.Step13_PrepareHourlyUnitData() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(52, "Preparing Appendix D hourly data...");
								bCreateParsed = mainEMM.Step14_PrepareHourlyData_AppendixD() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(54, "Loading Appendix D history data...");
								bCreateParsed = mainEMM.Step15_Load3YearsHistoryData_AppendixD() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(56, "Preparing Appendix D hourly data and substitute data...");
								bCreateParsed = mainEMM.Step16_PrepareHourlyData_AppendixD() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(58, "Preparing CEM hourly data (stage 1/5)...");
								mainEMM.Step17_PrepareHourlyData_CEM();
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(60, "Loading CEM history data (stage 2/5)...");
								bCreateParsed = mainEMM.Step18_Load3YearsHistoryData_CEM() && bCreateParsed;
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							if (!bwSender.CancellationPending & bCreateParsed)
							{
								bwSender.ReportProgress(60, "Preparing CEM hourly data and substitute data (stage 3/5)...");
								mainEMM.Step19_PrepareHourlyData_CEM();
								if (bCreateParsed == false)
									e.Cancel = true;
							}
							bwSender.ReportProgress(64, "");

							// Only a fully successful pipeline supplies report data and reuses the
							// emissions main object's history container; a failed step marks
							// ReportCreationError.
							if (bCreateParsed)
							{
								bwReturn.ReportData = mainEMM.ReportHourlyData;
								hdcTmpHistory = mainEMM.HistoryData.Loader.DocContainer;
							}
							else
							{
								bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError;
								bwReturn.ReportData = null;
								hdcTmpHistory = null;
							}
						}
						catch (Exception exErr)
						{
							// An exception in the pipeline is reported as ReportCreationError, and
							// the run goes on to the history step with no report data.
							MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0032", "Cannot create Fuel Flow-to-Load Test; Error loading emissions data; " + exErr.Message);
							bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError;
							bwReturn.ReportData = null;
							hdcTmpHistory = null;
						}
					}
					else
					{
						// Cached data from an earlier create is reused, with the history container
						// left null so it is parsed fresh below.
						bwReturn.ReportData = bwArgs.ReportData;
						hdcTmpHistory = null;
					}
					// When the pipeline was skipped or did not supply one, a separate history
					// container is built and both its emission and QA documents are parsed. Either
					// parse returning false, or an exception, leaves the container null with
					// HistoryParseError.
					if (hdcTmpHistory is null)
					{
						//create and parse history document container
						hdcTmpHistory = new HistoryDocContainer(memmInputs.SQLSiteID, memmInputs.SQLBreezeConnection, memmInputs.ORIS, memmInputs.UnitID);
						try
						{
							if (hdcTmpHistory.ParseEmissionDocs() == false)
							{
								hdcTmpHistory = null;
								bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError;
							}
							else if (hdcTmpHistory.ParseQADocs() == false)
							{
								hdcTmpHistory = null;
								bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError;
							}
						}
						catch (Exception exErr)
						{
							MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0033", "Cannot create Fuel Flow-to-Load Test; error parsing ECMPS documents. " + exErr.Message);
							bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError;
							bwReturn.ReportData = null;
							hdcTmpHistory = null;
						}
					}

					//check that monitor system exists
					var monSys = bwArgs.UnitPipe.FindMonSystem_(bwArgs.MonitorID);
					if (monSys != null)
					{
						var usoTmp = new QAUI_FFTL_RowTagData();

						//test for valid baseline via created baselinelist if historical or current update otherwise set baseline to NULL for report generation
						if (!bwSender.CancellationPending & bCreateParsed)
						{
							// Chooses between the supplied baselines and those in the history
							// documents. Finding none is logged as an error, but the test is still
							// attempted with a null baseline.
							var resBase = FindFFTLBaselineToUse(bwArgs.MonitoringPlan, bwArgs.UnitPipe, bwArgs.MonitorID, bwArgs.EmissionMainOptions, hdcTmpHistory, bwArgs.Baselines);
							if (resBase is null)
							{
								MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Low, "BUIQA-0034", "Cannot create Fuel Flow-to-Load Test; Unable to find any Fuel Flow-to-Load baseline data for system '" + bwArgs.MonitorID + "'.");
								bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.BaselineDeterminationError;
							}

							//turn data into test summmaries using the currently selected equation.
							TestSummary? resultSum = null;
							var dataFFTL = new DPADictionary();
							try
							{
								// Builds the test summary and returns the hourly series through
								// dataFFTL. An exception logs a severe message, sets the baseline
								// to null and leaves resultSum null.
								resultSum = DataPrep_FFTLCheck.CreateFFTLCheck(bwArgs.MonitoringPlan, bwArgs.UnitPipe, bwArgs.MonitorID, resBase, bwReturn.ReportData, out dataFFTL, true, true, true);
							}
							catch (Exception exFFTL)
							{
								MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0225", $"Unable to create Fuel Flow-to-Load Test for system '{monSys.MonitoringSystemId}'.", exFFTL);
								resBase = null;
								bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.Failed;
							}
							// A null summary is reported, but the row data below is still built
							// with a null CheckSummary, which LoadTestGrid and QATests skip.
							if (resultSum is null)
							{
								//this allows the user to back out without creating this category
								MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.High, "BUIQA-0035", $"Cannot create Fuel Flow-to-Load Test for system '{monSys.MonitoringSystemId}'.");
							}
							else
							{
								//verify if test is valid in the next quarter(s)
								resultSum.TestReasonCode = TestReasonCodeType.Periodic;
								// The due date is counted from the value GetFirstDateInQuarter
								// returns for the baseline's begin hour.
								DateTime? dtmLastTestDate = null;
								if (resBase != null)
								{
									if (resBase.BeginDateHour_.HasValue)
										dtmLastTestDate = CalendarRoutines.GetFirstDateInQuarter(resBase.BeginDateHour_.Value);
								}
								if (resultSum.FirstDateInQuarter_.HasValue && dtmLastTestDate.HasValue)
								{
									// Adding 3 * 20 months places the due date 20 quarters after
									// that quarter start. When the baseline began exactly at that
									// quarter-start value, the due date is moved back one more
									// quarter.
									var dtmDue = dtmLastTestDate.Value.AddMonths(3 * 20);
									//move back to previous quarter to be sure that due the check is due in, inclusive with check method
									if (dtmLastTestDate.Value == resBase.BeginDateHour_.Value)
										dtmDue = CalendarRoutines.GetFirstDateInPreviousQuarter(dtmDue);
									// Counts quarters from the test's quarter to the due quarter:
									// 4 times the year difference plus the difference in quarter
									// numbers. Example: due in 2024 Q1 with the test in 2023 Q4
									// gives 4*1 + 1 - 4 = 1, which writes the NEXT QUARTER
									// comment; due in 2025 Q3 gives 4*2 + 3 - 4 = 7 quarters.
									var intDueInQNum = 4 * (dtmDue.Year - resultSum.FirstDateInQuarter_.Value.Year) + CalendarRoutines.GetQuarterNumber(dtmDue) - CalendarRoutines.GetQuarterNumber(resultSum.FirstDateInQuarter_.Value);
									// A failed test forces 0, so no due comment is written; only
									// counts from 1 to 20 produce one.
									if (resultSum.TestResultCode == TestSummaryTestResultCodeType.Fail)
										intDueInQNum = 0;
									if (intDueInQNum == 1)
										resultSum.TestComment = string.Format("Fuel flowmeter QA tests/inspections for system '{0}' will be required NEXT QUARTER ({1} Q{2}).  FFTL baseline test ID '{3}' started in {4} Q{5}.", resBase.MonitoringSystemId, dtmDue.Year, CalendarRoutines.GetQuarterNumber(dtmDue), resBase.TestNumber, dtmLastTestDate.Value.Year, CalendarRoutines.GetQuarterNumber(dtmLastTestDate.Value));
									else if (intDueInQNum < 21 && intDueInQNum > 0)
										resultSum.TestComment = string.Format("The next fuel flowmeter QA tests/inspections for system '{0}' will be required in {1} quarters ({2} Q{3}) or sooner.  FFTL baseline test ID '{4}' started in {5} Q{6}.", resBase.MonitoringSystemId, intDueInQNum, dtmDue.Year, CalendarRoutines.GetQuarterNumber(dtmDue), resBase.TestNumber, dtmLastTestDate.Value.Year, CalendarRoutines.GetQuarterNumber(dtmLastTestDate.Value));
								}

								//write to breeze run record
								if ((bwReturn.BreezeRunRecordId ?? Guid.Empty) != Guid.Empty)
								{
									// The QA JSON document wraps only this summary. If
									// serialization fails, neither document is written to the run
									// record.
									var tmpJSON = new QualityAssuranceAndCert();
									tmpJSON.OrisCode = bwArgs.EmissionMainOptions.ORIS;
									tmpJSON.Version_ = QualityAssuranceAndCert.QASchemaVersionType_.Version1;
									tmpJSON.TestSummaryData.Add(resultSum);
									if (!new QualityAssuranceAndCertWrapper(tmpJSON).ToJson(out string strQACert, false))
									{
										MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0226", "Unable to serialize QA document");
									}
									else
									{
										// vQAFlag gates the CSV, which is written only after the
										// JSON document record has been created. Both document
										// names are built from the same timestamp.
										var vQAFlag = false;
										//create a timestamp for the test run time
										var dtmTimestamp = DateTime.Now;

										//write QA to database
										try
										{
											string strTestTypes = string.Join(" ", tmpJSON.GetTestTypes());
											var strQAFile = DocumentNameFunctions.BuildQAJsonDocName(bwArgs.EmissionMainOptions.FirstDateInQuarter, bwArgs.EmissionMainOptions.ORIS, bwArgs.EmissionMainOptions.UnitID, dtmTimestamp, strTestTypes);
											var docRecID = mainDB.CedarDBBreeze.CreateBreezeRunDocumentRecord(bwArgs.EmissionMainOptions.SQLSiteID, bwReturn.BreezeRunRecordId.Value, "QA", strQAFile, "application/json", strQACert) ?? Guid.Empty;
											if (docRecID == Guid.Empty)
												MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0227", "Cannot write QA/cert data to database.");
											else
											{
												MessageRaising.RaiseMessage(SeverityLevel.Trace, "BUIQA-0228", "Wrote QA/cert data to BreezeRunDocument record '" + docRecID + "'.");
												vQAFlag = true;
											}
										}
										catch (Exception exQAJSON)
										{
											MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0229", "Cannot write QA/cert data to database.", exQAJSON.Message);
											MessageRaising.RaiseMessage(SeverityLevel.Trace, "BUIQA-0230", exQAJSON.Message, exQAJSON.StackTrace);
										}
										//write support file to database
										if (vQAFlag)
										{
											try
											{
												// The CSV header units come from the first baseline
												// record, and its rows from the hourly series that
												// CreateFFTLCheck returned; a null result skips the
												// write. The CSV's name is the QA document name
												// built with the diagnostic test type, with .json
												// replaced by .csv.
												var strCSV = WriteFFTLHourlyInputDataToCSV(bwArgs.EmissionMainOptions.ORIS, bwArgs.EmissionMainOptions.UnitID, bwArgs.MonitorID, monSys.FuelCode, resBase.FuelFlowToLoadBaselineData[0], dataFFTL);
												if (!string.IsNullOrEmpty(strCSV))
												{
													string strTestTypes = TestTypeCodeType.FuelFlowToLoadDiagnostic.ToString();
													var strQAFile = DocumentNameFunctions.BuildQAJsonDocName(bwArgs.EmissionMainOptions.FirstDateInQuarter, bwArgs.EmissionMainOptions.ORIS, bwArgs.EmissionMainOptions.UnitID, dtmTimestamp, strTestTypes).Replace(".json", ".csv");
													var docRecID = mainDB.CedarDBBreeze.CreateBreezeRunDocumentRecord(bwArgs.EmissionMainOptions.SQLSiteID, bwReturn.BreezeRunRecordId.Value, "QA", strQAFile, "text/csv", strCSV) ?? Guid.Empty;
													if (docRecID == Guid.Empty)
														MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0231", "Cannot write diagnostic csv data to database.");
													else
														MessageRaising.RaiseMessage(SeverityLevel.Trace, "BUIQA-0232", "Wrote diagnostic csv data to BreezeRunDocument record '" + docRecID + "'.");
												}
											}
											catch (Exception exQACSV)
											{
												MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0233", "Cannot write diagnostic csv data to database.", exQACSV.Message);
												MessageRaising.RaiseMessage(SeverityLevel.Trace, "BUIQA-0234", exQACSV.Message, exQACSV.StackTrace);
											}
										}
									}
								}
							}
							// The row data is built whenever no cancel is pending and the earlier
							// steps succeeded, even if the summary or baseline is null; all
							// exclusions start true.
							usoTmp.UnitPipe = bwArgs.UnitPipe;
							usoTmp.FuelSystem = monSys;
							usoTmp.CheckSummary = resultSum;
							usoTmp.BaselineSummary = resBase;
							usoTmp.Data = dataFFTL;
							usoTmp.ExcludeCoFire = true;
							usoTmp.ExcludeRamping = true;
							usoTmp.ExcludeLowLoad = true;
							usoTmp.CheckSummary = resultSum;
							bwReturn.CheckData = usoTmp;
							// Reaching this point sets ErrorType to None, so the completion
							// handler adds CheckData to the report list.
							bwReturn.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.None;
						}
						else
						{
							// A pending cancel or an earlier failed step cancels the run.
							e.Cancel = true;
						}
						e.Result = bwReturn;
					}
					else
					{
						e.Result = null;
					}

					// Final run status: FAIL for any error type other than None, CANCEL when
					// cancellation was requested or e.Cancel was set, and OK otherwise.
					if (bwReturn != null && bwReturn.BreezeRunRecordId.GetValueOrDefault() != Guid.Empty)
					{
						string strResult = "OK";
						if (bwReturn.ErrorType != BGW_CreateFFTLResults.FFTLCreateErrorType.None)
							strResult = "FAIL";
						else if (bwSender.CancellationPending || e.Cancel)
							strResult = "CANCEL";
						if (!WriteRunResultToRunRecord(mainDB, bwArgs.EmissionMainOptions.SQLSiteID, bwReturn.BreezeRunRecordId.GetValueOrDefault(), strResult))
							MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0235", "Cannot update BreezeRun record.");
					}
				}
				finally
				{
					// The database object is disposed on every exit from the inner block,
					// including the early returns.
					if (mainDB != null)
						mainDB.Dispose();
				}
			}
			catch (Exception exDB)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0236", "Cannot create Fuel Flow-to-Load Test.", exDB.Message);
				MessageRaising.RaiseMessage(SeverityLevel.Trace, "BUIQA-0237", exDB.Message, exDB.StackTrace);
			}
		}

		/// <summary>
		/// Returns true only when the update call returns true; a null database object, a null
		/// CedarDBBreeze or an exception gives false.
		/// </summary>
		private bool WriteRunResultToRunRecord(C7mDBIL.Main? dbilMain, string cedarSiteID, Guid breezeRunRecordId, string resultText)
		{
			bool WriteRunResultToRunRecord;
			try
			{
				WriteRunResultToRunRecord = dbilMain?.CedarDBBreeze?.UpdateBreezeRunResult(cedarSiteID, breezeRunRecordId, resultText) == true;
			}
			catch
			{
				WriteRunResultToRunRecord = false;
			}
			return WriteRunResultToRunRecord;
		}

		/// <summary>
		/// Runs on the UI thread after a worker ends. Results from workers no longer in
		/// mBackGroundWorkers are ignored. A cancelled run drops the cached report data, and a
		/// successful one adds its row data to the report list and caches its report data for the
		/// next create. Finally the worker is unregistered, the grid is reloaded and the toolbar is
		/// restored.
		/// </summary>
		private void BGW_CreateFFTLChecksComplete(object sender, RunWorkerCompletedEventArgs e)
		{
			BGW_CreateFFTLResults bwReturn = null;
			var bwSender = sender as BackgroundWorker;
			if (!mBackGroundWorkers.Contains(bwSender))
				//the background worker does not exist in our list anymore.. might have been cancelled?
				return;

			//check for calcellation
			if (e.Cancelled)
				mdpaReportData = null;
			else
				bwReturn = e.Result as BGW_CreateFFTLResults;

			//check for null
			if (bwReturn is null)
			{
				// A null result covers cancellation, a missing monitoring system, and failures
				// before any result was set.
				MsgBox("Unable to create Fuel Flow-to-Load Test.", MsgBoxStyle.OkOnly, "breez75");
			}
			else
			{
				if (bwReturn.ErrorType != BGW_CreateFFTLResults.FFTLCreateErrorType.None)
				{
					// Failed has no case here, so it shows no message box.
					switch (bwReturn.ErrorType)
					{
						case BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError:
							{
								MsgBox("Cannot create Fuel Flow-to-Load Test; unable to determine quarterly emissions data.", MsgBoxStyle.OkOnly, "breez75");
								break;
							}

						case BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError:
							{
								MsgBox("Cannot create Fuel Flow-to-Load Test; error parsing ECMPS documents.", MsgBoxStyle.OkOnly, "breez75");
								break;
							}

						case BGW_CreateFFTLResults.FFTLCreateErrorType.BaselineDeterminationError:
							{
								MsgBox("Cannot create Fuel Flow-to-Load Test; no baseline data found in ECMPS documents.", MsgBoxStyle.OkOnly, "breez75");
								break;
							}
					}
				}
				else
				{
					// This is where created tests enter the list; the new entry becomes the last
					// of the report entries in the grid.
					mfqadReportFFTLChecks.Add(bwReturn.CheckData);
					mdpaReportData = bwReturn.ReportData;
				}
			}

			//unregister the backgroundworker
			if (bwSender != null)
			{
				// These removals mirror the handler attachments made in CreateFFTLCheck.
				bwSender.DoWork -= new DoWorkEventHandler(BGW_CreateFFTLChecksMain);
				bwSender.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(BGW_CreateFFTLChecksComplete);
				bwSender.ProgressChanged -= new ProgressChangedEventHandler(BGW_CreateFFTLChecksProgress);
				tsbChecksCancel.Click -= new EventHandler(BGW_CreateFFTLChecksCancel);
				mBackGroundWorkers.Remove(bwSender);
			}
			else
				MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BUIQA-0036", "Lost reference to background worker, this should not happen!");

			//clear out and reload the grid.
			xgcFFTLChecks.DataRows.Clear();
			// Reloading makes the last row current and selected.
			LoadTestGrid();

			tspbChecksProgress.Visible = false;
			tsbChecksCancel.Visible = false;

			tsbDelete.Enabled = true;
			tsbCreate.Enabled = true;
			// These run after LoadTestGrid and override its per-row enabling: any row at all
			// enables Data, Baseline and Evaluate.
			tsbData.Enabled = xgcFFTLChecks.DataRows.Count > 0;
			tsbBaseline.Enabled = tsbData.Enabled;
			tsbEvaluate.Enabled = tsbData.Enabled;
			tsbNext.Enabled = true;
			tsbPrevious.Enabled = true;
			Cursor = Cursors.Default;
		}

		/// <summary>
		/// Copies worker progress to the progress bar. A non-blank status text becomes its tooltip,
		/// so the empty text sent at 64 keeps the previous tooltip.
		/// </summary>
		private void BGW_CreateFFTLChecksProgress(object sender, ProgressChangedEventArgs e)
		{
			tspbChecksProgress.Value = e.ProgressPercentage;
			try
			{
				string s = e.UserState?.ToString();
				if (!string.IsNullOrWhiteSpace(s))
				{
					tspbChecksProgress.ToolTipText = s;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Requests cancellation of every worker in the list. The worker checks CancellationPending
		/// only between steps, so the step in progress finishes first.
		/// </summary>
		private void BGW_CreateFFTLChecksCancel(object sender, EventArgs e)
		{
			//cancel any currently running background workers.
			foreach (var bwTmp in mBackGroundWorkers)
				bwTmp.CancelAsync();
		}
		#endregion

		#region Helpers
		/// <summary>
		/// Chooses the baseline for a system. From history, it takes the last sorted-list entry
		/// whose monitoring system ID matches MID; from the supplied list, the last FFTL baseline
		/// matching both the system and the unit. The supplied one wins only if it has an end hour
		/// and either there is no history baseline or the history one has an end hour no later than
		/// its own. Otherwise the history baseline is returned, which may be null.
		/// </summary>
		private TestSummary FindFFTLBaselineToUse(MonitoringPlan mp, IUnitStackPipe usp, string MID, InputOptions inputs, HistoryDocContainer hdc, List<TestSummary> baselines)
		{
			TestSummary tsdTmp = null;
			TestSummary tsdHis = null;
			TestSummary tsdCur = null;
			IList<TestSummary> tsdHCur = null;
			// Without a history container, only the supplied baselines are considered.
			if (hdc is not null)
				tsdHCur = hdc.QACertDocs.GetTestSummarySortedList(mp.OrisCode, usp.Id_, TestTypeCodeType.FuelFlowToLoadBaseline, inputs.LastDateTimeInQuarter, HistoryQACertDocCollection.QATestReturnOptions.SystemWideMatchingTests).Values;
			if (baselines != null)
			{
				foreach (var tsdBase in baselines)
				{
					if (tsdBase.TestTypeCode == TestTypeCodeType.FuelFlowToLoadBaseline)
					{
						if ((tsdBase.MonitoringSystemId ?? "") == (MID ?? ""))
						{
							if ((tsdBase.UnitId ?? "") == (usp.Id_ ?? ""))
							{
								tsdHis = tsdBase;
							}
						}
					}
				}
			}
			if (tsdHCur != null)
			{
				foreach (var tsdBase in tsdHCur)
				{
					if ((tsdBase.MonitoringSystemId ?? "") == (MID ?? ""))
						tsdCur = tsdBase;
				}
			}
			// Example: if the supplied baseline ends 2023-06-30 23:00 and the history one ends
			// 2023-03-31 23:00, the supplied one is used; if the history baseline has no end hour,
			// the history baseline is kept.
			tsdTmp = tsdCur;
			if (tsdHis is not null)
			{
				if (tsdHis.EndDateHour_ is not null)
				{
					if (tsdCur is null || (!(tsdCur.EndDateHour_ is null) && tsdHis.EndDateHour_.Value >= tsdCur.EndDateHour_.Value))
					{
						tsdTmp = tsdHis;
					}
				}
			}
			return tsdTmp;
		}

		/// <summary>
		/// Entering evaluation validates the summary editor, hides navigation, Create and Delete,
		/// and turns the upper grid into the conflict layout filled for the selected row. Leaving
		/// rebuilds the test list and reselects the evaluated row. A validation failure unchecks
		/// the button, which runs this handler again in its leaving branch.
		/// </summary>
		private void tsbEvaluate_CheckStateChanged(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState == CheckState.Checked)
			{
				mFFTLTestToCheck = null;
				if (FftlCheck.ValidateChildren() == false)
				{
					tsbEvaluate.Checked = false;
					return;
				}
				tsbNext.Enabled = false;
				tsbPrevious.Enabled = false;
				// Unchecking Data and Baseline first runs their restore branches, so the summary
				// panel is visible; both buttons are then disabled.
				tsbData.CheckState = CheckState.Unchecked;
				tsbBaseline.CheckState = CheckState.Unchecked;
				tsbData.Enabled = false;
				tsbBaseline.Enabled = false;
				ToolStripSeparator2.Visible = false;
				ToolStripSeparator3.Visible = false;
				tsbNext.Visible = false;
				tsbPrevious.Visible = false;
				tsbCreate.Visible = false;
				tsbDelete.Visible = false;
				tslFFTLChecks.Text = "Evaluation";

				//switch to conflicts grid based on selected row
				mFFTLTestToCheck = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckConflict);
				LoadConflictGrid();
			}
			else
			{
				//switch back to select test grid
				InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest);
				LoadTestGrid();
				// LoadTestGrid selected the last row. All selection is cleared, and the evaluated
				// row is found by reference in the rebuilt grid and made selected, current and
				// visible.
				while (xgcFFTLChecks.SelectedRows.Count > 0)
					xgcFFTLChecks.SelectedRows[0].IsSelected = false;
				if (mFFTLTestToCheck != null)
				{
					bool bFoundRow = false;
					int intRow = 0;
					while (!bFoundRow & intRow < xgcFFTLChecks.DataRows.Count)
					{
						var xrTmp = xgcFFTLChecks.DataRows[intRow];
						if (xgcFFTLChecks.DataRows[intRow].Tag as QAUI_FFTL_RowTagData == mFFTLTestToCheck)
						{
							bFoundRow = true;
							if (xrTmp.CanBeSelected)
								xrTmp.IsSelected = true;
							if (xrTmp.CanBeCurrent)
								xgcFFTLChecks.CurrentRow = xrTmp;
							xrTmp.BringIntoView();
						}
						else
							intRow += 1;
					}
				}
				// Restores the toolbar items hidden or disabled on entry, including the title
				// text.
				tsbNext.Enabled = true;
				tsbPrevious.Enabled = true;
				tsbData.Enabled = true;
				tsbBaseline.Enabled = true;
				ToolStripSeparator2.Visible = true;
				ToolStripSeparator3.Visible = true;
				tsbNext.Visible = true;
				tsbPrevious.Visible = true;
				tsbCreate.Visible = true;
				tsbDelete.Visible = true;
				tslFFTLChecks.Text = "Fuel Flow-to-Load Tests";
			}
		}

		/// <summary>
		/// Shows the hourly panel for the selected row and locks everything that could change the
		/// selection or the grid; unchecking returns to the summary panel and unlocks. Baseline is
		/// unchecked first, so its restore branch runs before this branch disables the buttons.
		/// </summary>
		private void tsbData_CheckStateChanged(object sender, EventArgs e)
		{
			if (tsbData.CheckState == CheckState.Checked)
			{
				//disable other checks
				tsbBaseline.Checked = false;

				tsbNext.Enabled = false;
				tsbPrevious.Enabled = false;
				tsbEvaluate.Enabled = false;
				tsbCreate.Enabled = false;
				tsbDelete.Enabled = false;
				xgcFFTLChecks.Enabled = false;

				Cursor = Cursors.WaitCursor;

				// Reads the first selected row, so a selection must exist.
				mFFTLTestToCheck = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
				pnlFFTLTestSummary.Visible = false;
				pnlFFTLBaseline.Visible = false;
				pnlFFTLTestData.Visible = true;
				LoadHourlyDataGrid();
				Cursor = Cursors.Default;
			}
			else
			{
				tsbEvaluate.Enabled = !tsbBaseline.Checked;

				pnlFFTLTestData.Visible = false;
				pnlFFTLBaseline.Visible = false;
				pnlFFTLTestSummary.Visible = true;
				tsbNext.Enabled = true;
				tsbPrevious.Enabled = true;
				tsbCreate.Enabled = true;
				tsbDelete.Enabled = true;
				xgcFFTLChecks.Enabled = true;
				tsbEvaluate.Enabled = true;
			}
		}

		/// <summary>
		/// Shows the read-only baseline panel after unchecking Data, whose restore branch runs
		/// first. Unlike the Data view, this branch does not disable the checks grid; while
		/// Baseline is checked, a selection change updates the summary editor but not the baseline
		/// view. Unchecking brings back the summary panel.
		/// </summary>
		private void tsbBaseline_CheckStateChanged(object sender, EventArgs e)
		{
			if (tsbBaseline.CheckState == CheckState.Checked)
			{
				//disable other checks
				tsbData.Checked = false;

				tsbNext.Enabled = false;
				tsbPrevious.Enabled = false;
				tsbCreate.Enabled = false;
				tsbDelete.Enabled = false;
				tsbEvaluate.Enabled = false;
				pnlFFTLTestSummary.Visible = false;
				pnlFFTLTestData.Visible = false;
				pnlFFTLBaseline.Visible = true;
			}
			else
			{
				tsbEvaluate.Enabled = !tsbData.Checked;
				tsbData.Enabled = true;

				pnlFFTLTestData.Visible = false;
				pnlFFTLBaseline.Visible = false;
				pnlFFTLTestSummary.Visible = true;
				tsbPrevious.Enabled = true;
				tsbNext.Enabled = true;
				tsbCreate.Enabled = true;
				tsbDelete.Enabled = true;
			}
		}

		/// <summary>
		/// Raised by the summary editor after an edit. In test-list mode, the current row's cells
		/// are refreshed from its tag's summary; in evaluation, the conflict rows are cleared and
		/// recomputed so that they reflect the edit.
		/// </summary>
		private void FftlCheck_DataEdited(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState != CheckState.Checked)
			{
				var xrTmp = xgcFFTLChecks.CurrentRow as Xceed.Grid.DataRow;
				if (xrTmp is not null)
				{
					var qadTmp = xrTmp.Tag as QAUI_FFTL_RowTagData;
					if (qadTmp is not null)
					{
						var tsTmp = qadTmp.CheckSummary;
						if (tsTmp is not null)
						{
							xrTmp.Cells[MCONST_XGCFIELD_TESTID].Value = tsTmp.TestNumber;
							xrTmp.Cells[MCONST_XGCFIELD_MID].Value = tsTmp.MonitoringSystemId;
							if (tsTmp.TestResultCode != TestSummaryTestResultCodeType.None)
								xrTmp.Cells[MCONST_XGCFIELD_TESTRESULT].Value = tsTmp.TestResultCode.ToString();
							else
								xrTmp.Cells[MCONST_XGCFIELD_TESTRESULT].Value = "";
						}
					}
				}
			}
			if (tsbEvaluate.CheckState == CheckState.Checked)
			{
				if (mFFTLTestToCheck != null)
				{
					xgcFFTLChecks.DataRows.Clear();
					LoadConflictGrid();
				}
			}
		}

		/// <summary>
		/// Keeps the lower editors in step with the selected test row. It does nothing in
		/// evaluation, where the rows are untagged conflicts. The baseline view and toolbar
		/// enabling are updated only while no toggle is checked, whereas the summary editor and the
		/// exclusion buttons always follow the selection. The exclusion handlers also call it
		/// directly after a recalculation.
		/// </summary>
		private void xgcFFTLChecks_SelectedRowsChanged(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState != CheckState.Checked)
			{
				if (xgcFFTLChecks.SelectedRows.Count > 0)
				{
					var qadTmp = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
					if (qadTmp is not null)
					{
						FftlCheck.QATestSummaryData = qadTmp.CheckSummary;
						if (tsbEvaluate.CheckState != CheckState.Checked && tsbData.CheckState != CheckState.Checked && tsbBaseline.CheckState != CheckState.Checked)
						{
							FftlBase.QATestSummaryData = qadTmp.BaselineSummary;
							tsbEvaluate.Enabled = qadTmp.CheckSummary != null;
							tsbData.Enabled = qadTmp.Data != null;
							tsbBaseline.Enabled = qadTmp.BaselineSummary != null;
						}
						SetExclusionButtons(qadTmp);
					}
					else
					{
						FftlCheck.QATestSummaryData = null;
						FftlBase.QATestSummaryData = null;
						tsbEvaluate.Enabled = false;
						tsbData.Enabled = false;
						tsbBaseline.Enabled = false;
						SetExclusionButtons(qadTmp);
					}
				}
			}
		}

		/// <summary>
		/// Moves the selection down one row, but only after the summary editor validates; on the
		/// last row nothing moves.
		/// </summary>
		private void tsbNext_Click(object sender, EventArgs e)
		{
			if (xgcFFTLChecks.CurrentRow is Xceed.Grid.DataRow xrTmp)
			{
				if (FftlCheck.ValidateChildren())
				{
					var intRow = xgcFFTLChecks.DataRows.IndexOf(xrTmp);
					if (intRow < xgcFFTLChecks.DataRows.Count - 1)
					{
						xrTmp.IsSelected = false;
						xrTmp = xgcFFTLChecks.DataRows[intRow + 1];
						if (xrTmp.CanBeSelected)
							xrTmp.IsSelected = true;
						if (xrTmp.CanBeCurrent)
							xgcFFTLChecks.CurrentRow = xrTmp;
						xrTmp.BringIntoView();
					}
				}
			}
		}

		/// <summary>
		/// Moves the selection up one row, but only after the summary editor validates; on the
		/// first row nothing moves.
		/// </summary>
		private void tsbPrevious_Click(object sender, EventArgs e)
		{
			if (xgcFFTLChecks.CurrentRow is Xceed.Grid.DataRow xrTmp)
			{
				if (FftlCheck.ValidateChildren())
				{
					var intRow = xgcFFTLChecks.DataRows.IndexOf(xrTmp);
					if (intRow > 0)
					{
						xrTmp.IsSelected = false;
						xrTmp = xgcFFTLChecks.DataRows[intRow - 1];
						if (xrTmp.CanBeSelected)
							xrTmp.IsSelected = true;
						if (xrTmp.CanBeCurrent)
							xgcFFTLChecks.CurrentRow = xrTmp;
						xrTmp.BringIntoView();
					}
				}
			}
		}

		/// <summary>
		/// Removes the current row's tag from whichever lists hold it and deletes the row, then
		/// selects the row now at the same index, or else the last row. Example: with five rows,
		/// deleting index 1 selects the new index 1, and deleting index 4 selects the new last row,
		/// index 3. A grid that becomes empty is reloaded to show the placeholder.
		/// </summary>
		private void tsbDelete_Click(object sender, EventArgs e)
		{
			if (xgcFFTLChecks.CurrentRow is Xceed.Grid.DataRow xrTmp)
			{
				var intRow = xgcFFTLChecks.DataRows.IndexOf(xrTmp);
				var qadTmp = xrTmp.Tag as QAUI_FFTL_RowTagData;
				if (mfqadImportedFFTLChecks.Contains(qadTmp))
					mfqadImportedFFTLChecks.Remove(qadTmp);
				if (mfqadCreatedFFTLChecks.Contains(qadTmp))
					mfqadCreatedFFTLChecks.Remove(qadTmp);
				if (mfqadReportFFTLChecks.Contains(qadTmp))
					mfqadReportFFTLChecks.Remove(qadTmp);
				xgcFFTLChecks.DataRows.Remove(xrTmp);
				if (xgcFFTLChecks.DataRows.Count == 0)
				{
					LoadTestGrid();
				}
				else if (intRow < xgcFFTLChecks.DataRows.Count - 1)
				{
					xrTmp = xgcFFTLChecks.DataRows[intRow];
					if (xrTmp.CanBeSelected)
						xrTmp.IsSelected = true;
					if (xrTmp.CanBeCurrent)
						xgcFFTLChecks.CurrentRow = xrTmp;
					xrTmp.BringIntoView();
				}
				else
				{
					xrTmp = xgcFFTLChecks.DataRows[xgcFFTLChecks.DataRows.Count - 1];
					if (xrTmp.CanBeSelected)
						xrTmp.IsSelected = true;
					if (xrTmp.CanBeCurrent)
						xgcFFTLChecks.CurrentRow = xrTmp;
					xrTmp.BringIntoView();
				}
			}
		}

		/// <summary>
		/// CheckOnClick has already flipped the button by the time Click fires. All three current
		/// button states are copied to the selected row, its result is recalculated, and the
		/// selection handler refreshes the editor and the button labels. Nothing happens during
		/// evaluation.
		/// </summary>
		private void tsbCofire_Click(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState != CheckState.Checked)
			{
				if (xgcFFTLChecks.SelectedRows.Count > 0)
				{
					var qadTmp = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
					qadTmp.ExcludeCoFire = tsbCofire.Checked;
					qadTmp.ExcludeRamping = tsbRamping.Checked;
					qadTmp.ExcludeLowLoad = tsbLowLoad.Checked;
					RecalculateSummary(ref qadTmp);
					xgcFFTLChecks_SelectedRowsChanged(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Same sequence as tsbCofire_Click; each exclusion button stores the states of all three.
		/// </summary>
		private void tsbLowLoad_Click(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState != CheckState.Checked)
			{
				if (xgcFFTLChecks.SelectedRows.Count > 0)
				{
					var qadTmp = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
					qadTmp.ExcludeCoFire = tsbCofire.Checked;
					qadTmp.ExcludeRamping = tsbRamping.Checked;
					qadTmp.ExcludeLowLoad = tsbLowLoad.Checked;
					RecalculateSummary(ref qadTmp);
					xgcFFTLChecks_SelectedRowsChanged(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Same sequence as tsbCofire_Click; each exclusion button stores the states of all three.
		/// </summary>
		private void tsbRamping_Click(object sender, EventArgs e)
		{
			if (tsbEvaluate.CheckState != CheckState.Checked)
			{
				if (xgcFFTLChecks.SelectedRows.Count > 0)
				{
					var qadTmp = xgcFFTLChecks.SelectedRows[0].Tag as QAUI_FFTL_RowTagData;
					qadTmp.ExcludeCoFire = tsbCofire.Checked;
					qadTmp.ExcludeRamping = tsbRamping.Checked;
					qadTmp.ExcludeLowLoad = tsbLowLoad.Checked;
					RecalculateSummary(ref qadTmp);
					xgcFFTLChecks_SelectedRowsChanged(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// The exclusion toggles are shown only for rows with hourly data. Their checked states
		/// come from the row, and their labels show the excluded-hour counts from the summary's
		/// first test-data record, for example 12 Cofire, or 0 when a count is absent.
		/// </summary>
		private void SetExclusionButtons(QAUI_FFTL_RowTagData? data)
		{
			if (data is null || data.Data is null)
			{
				tsbCofire.Visible = false;
				tsbRamping.Visible = false;
				tsbLowLoad.Visible = false;
				tssChecksExclusions.Visible = false;
			}
			else
			{
				tsbCofire.Visible = true;
				tsbCofire.Checked = data.ExcludeCoFire;
				tsbRamping.Visible = true;
				tsbRamping.Checked = data.ExcludeRamping;
				tsbLowLoad.Visible = true;
				tsbLowLoad.Checked = data.ExcludeLowLoad;
				tssChecksExclusions.Visible = true;

				FuelFlowToLoadCheck? fftlTmp = null;
				if (data.CheckSummary is not null && data.CheckSummary.FuelFlowToLoadTestData.Count > 0)
					fftlTmp = data.CheckSummary.FuelFlowToLoadTestData[0];
				if (fftlTmp is not null)
				{
					if (fftlTmp.NumberOfHoursExcludedCofiring.HasValue)
						tsbCofire.Text = string.Format("{0} Cofire", fftlTmp.NumberOfHoursExcludedCofiring.Value);
					else
						tsbCofire.Text = "0 Cofire";
					if (fftlTmp.NumberOfHoursExcludedRamping.HasValue)
						tsbRamping.Text = string.Format("{0} Ramping", fftlTmp.NumberOfHoursExcludedRamping.Value);
					else
						tsbRamping.Text = "0 Ramping";
					if (fftlTmp.NumberOfHoursExcludedLowRange.HasValue)
						tsbLowLoad.Text = string.Format("{0} Low Load", fftlTmp.NumberOfHoursExcludedLowRange.Value);
					else
						tsbLowLoad.Text = "0 Low Load";
				}
				else
				{
					tsbCofire.Text = "0 Cofire";
					tsbRamping.Text = "0 Ramping";
					tsbLowLoad.Text = "0 Low Load";
				}
			}
		}

		/// <summary>
		/// Recomputes one row's result from its hourly data using the current exclusions, writing
		/// into the row's summary. Data up to one hour past the baseline end hour is used, or all
		/// data when there is none. With under 168 usable hours, the result is Expired without a
		/// baseline end hour, Insignificant when usable plus excluded hours reach 168, and
		/// Incomplete otherwise; with 168 or more, it is Pass or Fail against a limit derived from
		/// the average load and the maximum-load unit.
		/// </summary>
		private void RecalculateSummary(ref QAUI_FFTL_RowTagData fftlData)
		{
			if (fftlData is not null)
			{
				var dtmEnd = DateTime.MaxValue;
				if (fftlData.BaselineSummary is not null)
				{
					if (fftlData.BaselineSummary.EndDateHour_ is not null)
						dtmEnd = fftlData.BaselineSummary.EndDateHour_.Value.AddHours(1);
				}
				// The row's Data, UnitPipe and FuelSystem must be set here, and its CheckSummary
				// on the paths below.
				var resFFTL = DataPrep_FFTLCheck.FuelFlowToLoadFromData(fftlData.Data, mmpMonPlan.OrisCode, fftlData.UnitPipe.Id_, fftlData.FuelSystem.FuelCode, fftlData.ExcludeCoFire, fftlData.ExcludeRamping, fftlData.ExcludeLowLoad, dtmEnd);
				if (resFFTL is not null)
				{
					// Example: 100 used hours with 40 cofire, 20 ramping and 10 low-load
					// exclusions totals 170, giving Insignificant; 100 used with only 30 excluded
					// totals 130, giving Incomplete.
					if (resFFTL.Value.HoursUsed < 168)
					{
						//incomplete, return incomplete or expired depending on inputoptions
						if (fftlData.BaselineSummary?.EndDateHour_ is null)
						{
							fftlData.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Expired;
						}
						else if (resFFTL.Value.HoursUsed + resFFTL.Value.CoFireExclusionCount + resFFTL.Value.RampingExclusionCount + resFFTL.Value.LowLoadExclusionCount >= 168)
						{
							fftlData.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Insignificant;
						}
						else
						{
							fftlData.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Incomplete;
						}
					}
					else
					{
						//calc max limit
						MonitoringLoadData mldTmp = null;
						decimal? ddecTmpMax = null;
						// The load record in force at the end date of the data's first item
						// supplies the maximum-load unit.
						mldTmp = fftlData.UnitPipe.FindMonitorLoad_(fftlData.Data.FirstItem.EndDate);
						if (mldTmp is not null && mldTmp.MaximumLoadUnitsOfMeasureCode != MaximumLoadUnitsOfMeasureCodeType.None)
						{
							MaximumLoadUnitsOfMeasureCodeType mlmTmp;
							mlmTmp = mldTmp.MaximumLoadUnitsOfMeasureCode;
							ddecTmpMax = DataPrep_FFTLCheck.FuelFlowToLoadLimit(resFFTL.Value.AverageUsedLoad, mlmTmp);
						}
						// In this branch HoursUsed is at least 168, so a missing limit always
						// clears the row's summary and returns.
						if (ddecTmpMax is null & resFFTL.Value.HoursUsed > 0)
						{
							fftlData.CheckSummary = null;
							MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0029", "Unable to determine Fuel Flow-to-Load error limit.");
							return;
						}
						else
						{
							// Pass when the average difference is at most the limit; a missing
							// value counts as zero. Example: with a limit of 10, an average of 8.5
							// passes and 10.2 fails.
							if (resFFTL.Value.AverageDifference.GetValueOrDefault() <= ddecTmpMax.GetValueOrDefault())
								//pass
								fftlData.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Pass;
							else
								//fail
								fftlData.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Fail;
						}
					}

					//update summary data
					FuelFlowToLoadCheck? fftlTmp = null;
					// The first test-data record is updated in place, or created if absent, unless
					// the result is Expired, whose test data is cleared below.
					if (fftlData.CheckSummary.FuelFlowToLoadTestData.Count > 0)
					{
						fftlTmp = fftlData.CheckSummary.FuelFlowToLoadTestData[0];
					}
					else if (fftlData.CheckSummary.TestResultCode != TestSummaryTestResultCodeType.Expired)
					{
						fftlTmp = new FuelFlowToLoadCheck();
						fftlData.CheckSummary.FuelFlowToLoadTestData.Add(fftlTmp);
					}

					switch (fftlData.CheckSummary.TestResultCode)
					{
						// Incomplete and Insignificant carry no basis and no hours used; only
						// Insignificant keeps its positive exclusion counts, and zero counts
						// become null.
						case TestSummaryTestResultCodeType.Insignificant:
						case TestSummaryTestResultCodeType.Incomplete:
							{
								if (fftlTmp is not null)
								{
									fftlTmp.TestBasisCode = TestBasisCodeType.None;
									fftlTmp.NumberOfHoursUsed = null;
									if (fftlData.CheckSummary.TestResultCode == TestSummaryTestResultCodeType.Insignificant)
									{
										if (resFFTL.Value.CoFireExclusionCount > 0)
											fftlTmp.NumberOfHoursExcludedCofiring = resFFTL.Value.CoFireExclusionCount;
										else
											fftlTmp.NumberOfHoursExcludedCofiring = null;
										if (resFFTL.Value.RampingExclusionCount > 0)
											fftlTmp.NumberOfHoursExcludedRamping = resFFTL.Value.RampingExclusionCount;
										else
											fftlTmp.NumberOfHoursExcludedRamping = null;
										if (resFFTL.Value.LowLoadExclusionCount > 0)
											fftlTmp.NumberOfHoursExcludedLowRange = resFFTL.Value.LowLoadExclusionCount;
										else
											fftlTmp.NumberOfHoursExcludedLowRange = null;
									}
									else
									{
										fftlTmp.NumberOfHoursExcludedCofiring = null;
										fftlTmp.NumberOfHoursExcludedRamping = null;
										fftlTmp.NumberOfHoursExcludedLowRange = null;
									}
								}

								break;
							}

						// The basis is GHR when the baseline's first record has a BaselineGhr
						// value; otherwise it is Baseline.
						case TestSummaryTestResultCodeType.Pass:
						case TestSummaryTestResultCodeType.Fail:
							{
								//test completed, was it using baseline or ghr?
								if (fftlTmp is not null)
								{
									FuelFlowToLoadBaseline? lngGHR = null;
									if (fftlData.BaselineSummary is not null && fftlData.BaselineSummary.FuelFlowToLoadBaselineData.Count > 0)
										lngGHR = fftlData.BaselineSummary.FuelFlowToLoadBaselineData[0];
									if (lngGHR is not null)
									{
										if (lngGHR.BaselineGhr.HasValue)
											fftlTmp.TestBasisCode = TestBasisCodeType.GHR;
										else
											fftlTmp.TestBasisCode = TestBasisCodeType.Baseline;
									}
									else
										fftlTmp.TestBasisCode = TestBasisCodeType.Baseline;
									fftlTmp.AverageDifference = resFFTL.Value.AverageDifference;
									fftlTmp.NumberOfHoursUsed = resFFTL.Value.HoursUsed;
									if (resFFTL.Value.CoFireExclusionCount > 0)
										fftlTmp.NumberOfHoursExcludedCofiring = resFFTL.Value.CoFireExclusionCount;
									else
										fftlTmp.NumberOfHoursExcludedCofiring = null;
									if (resFFTL.Value.RampingExclusionCount > 0)
										fftlTmp.NumberOfHoursExcludedRamping = resFFTL.Value.RampingExclusionCount;
									else
										fftlTmp.NumberOfHoursExcludedRamping = null;
									if (resFFTL.Value.LowLoadExclusionCount > 0)
										fftlTmp.NumberOfHoursExcludedLowRange = resFFTL.Value.LowLoadExclusionCount;
									else
										fftlTmp.NumberOfHoursExcludedLowRange = null;
								}

								break;
							}

						case TestSummaryTestResultCodeType.Expired:
							{
								fftlData.CheckSummary.FuelFlowToLoadTestData.Clear();
								break;
							}

						case TestSummaryTestResultCodeType.Abort:
							{
								//nothing needed
								break;
							}
					}
				}
				else
				{
					// When no result can be computed from the data, the summary is cleared, so
					// LoadTestGrid skips this row.
					fftlData.CheckSummary = null;
					MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BUIQA-0030", "Unable to recalculate Fuel Flow-to-Load results.");
				}
			}
			else
				MessageRaising.RaiseMessage(SeverityLevel.Severe, "BUIQA-0031", "Cannot recalculate Fuel Flow-to-Load results without data.");
		}

		/// <summary>
		/// Builds the diagnostic CSV text from the hourly series. Every value of
		/// FuelFlowToLoadParamEnum must have a key in hourlyData, and all series must share the
		/// same begin date, end date and count; any missing key, mismatch or wrong type returns
		/// null after an error message. A header chosen from the baseline units is followed by one
		/// line per hour.
		/// </summary>
		private string? WriteFFTLHourlyInputDataToCSV(int oris, string uspid, string mid, SystemFuelCodeType fuel, FuelFlowToLoadBaseline baseline, DPADictionary hourlyData)
		{
			if (oris == 0 || string.IsNullOrWhiteSpace(uspid) || string.IsNullOrWhiteSpace(mid) || baseline is null || hourlyData is null || hourlyData.Count == 0)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0238", "Cannot write diagnostic data to csv document; required data is missing");
				return null;
			}

			var intHourCount = 0;
			var dtmMinHour = DateTime.MaxValue;
			var dtmMaxHour = DateTime.MinValue;
			DPANumeric<TermiteDecimal> dpanFFTLFuel = null;
			DPANumeric<TermiteDecimal> dpanFFTLCoFireFuel = null;
			DPANumeric<TermiteDecimal> dpanFFTLError = null;
			DPANumeric<TermiteDecimal> dpanFFTLLoad = null;
			DPA<bool> dpabFFTLCoFireFlag = null;
			DPA<bool> dpabFFTLRampingFlag = null;
			DPA<bool> dpabFFTLLowLoadFlag = null;

			// Iterates every enum value, so a parameter the switch does not handle must still
			// exist in the dictionary.
			foreach (DataPrep_FFTLCheck.FuelFlowToLoadParamEnum ffpEnum in (DataPrep_FFTLCheck.FuelFlowToLoadParamEnum[])(Enum.GetValues(typeof(DataPrep_FFTLCheck.FuelFlowToLoadParamEnum))))
			{
				var strKey = DataPrep_FFTLCheck.AssembleFFTLDataKey(oris, uspid, fuel, ffpEnum);
				if (hourlyData.ContainsKey(strKey))
				{
					var dpaRecord = hourlyData[strKey];
					// The first series found fixes the hour range the others must match.
					if (dtmMinHour == DateTime.MaxValue)
					{
						dtmMinHour = dpaRecord.BeginDate;
						dtmMaxHour = dpaRecord.EndDate;
						intHourCount = dpaRecord.Count;
					}
					else if (dtmMinHour != dpaRecord.BeginDate || dtmMaxHour != dpaRecord.EndDate || intHourCount != dpaRecord.Count)
					{
						MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0239", "Cannot write diagnostic data to csv document; required data is missing", $"MinHour={dtmMinHour}; BeginDate={dpaRecord.BeginDate}; MaxHour={dtmMaxHour}; EndDate={dpaRecord.EndDate}; HourCount={intHourCount}; DPAHourCount={dpaRecord.Count}");
						return null;
					}
					switch (ffpEnum)
					{
						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.FuelFlow:
							{
								dpanFFTLFuel = dpaRecord as DPANumeric<TermiteDecimal>;
								if (dpanFFTLFuel is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0240", "Cannot write diagnostic data to csv document; hourly fuel flow data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.FuelFlowMODC:
							{
								// This variable holds the FuelFlowMODC series, which decides for
								// each hour whether the fuel value is written.
								dpanFFTLCoFireFuel = dpaRecord as DPANumeric<TermiteDecimal>;
								if (dpanFFTLCoFireFuel is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0241", "Cannot write diagnostic data to csv document; hourly fuel flow MODC data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.PercentDifference:
							{
								dpanFFTLError = dpaRecord as DPANumeric<TermiteDecimal>;
								if (dpanFFTLError is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0243", "Cannot write diagnostic data to csv document; hourly error data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.TargetLoad:
							{
								dpanFFTLLoad = dpaRecord as DPANumeric<TermiteDecimal>;
								if (dpanFFTLLoad is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0242", "Cannot write diagnostic data to csv document; hourly load data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.CofirePulseExclusion:
							{
								dpabFFTLCoFireFlag = dpaRecord as DPA<bool>;
								if (dpabFFTLCoFireFlag is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0244", "Cannot write diagnostic data to csv document; hourly cofire flag data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.HourRampingExclusion:
							{
								dpabFFTLRampingFlag = (dpaRecord as DPA<bool>);
								if (dpabFFTLRampingFlag is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0245", "Cannot write diagnostic data to csv document; hourly ramping flag data is missing");
									return null;
								}
								break;
							}

						case DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.LowLoadExclusion:
							{
								dpabFFTLLowLoadFlag = dpaRecord as DPA<bool>;
								if (dpabFFTLLowLoadFlag is null)
								{
									MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0246", "Cannot write diagnostic data to csv document; hourly low-load flag data is missing");
									return null;
								}
								break;
							}
					}
				}
				else
				{
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0247", "Cannot write diagnostic data to csv document; hourly data '" + strKey + "' is missing");
					return null;
				}
			}

			//now we can write this data formatted to csv
			try
			{
				// The builder starts with room for 131072 characters.
				var OSB = new System.Text.StringBuilder(65536 * 2);
				// Same order of header choice as in ChangeHourlyColTitles, but the GHR headers use
				// btu, kbtu, KW and lb.
				if (baseline is null || baseline.GhrUnitsOfMeasureCode == GHRUnitsOfMeasureCodeType.None)
				{
					OSB.AppendLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad");
				}
				else if (baseline.FuelFlowToLoadUnitsOfMeasureCode != FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None)
				{
					switch (baseline.FuelFlowToLoadUnitsOfMeasureCode)
					{
						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None:
							{
								OSB.AppendLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MW:
							{
								OSB.AppendLine("Time,Fuel hscf,Load MW,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_klb:
							{
								OSB.AppendLine("Time,Fuel hscf,Load klb,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_MW:
							{
								OSB.AppendLine("Time,Fuel lb,Load MW,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_klb:
							{
								OSB.AppendLine("Time,Fuel lb,Load klb,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_MW:
							{
								OSB.AppendLine("Time,Fuel gal,Load MW,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_klb:
							{
								OSB.AppendLine("Time,Fuel gal,Load klb,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MMBTU:
							{
								OSB.AppendLine("Time,Fuel hscf,Load mmBtu,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.LB_MMBTU:
							{
								OSB.AppendLine("Time,Fuel lb,Load mmBtu,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.GAL_MMBTU:
							{
								OSB.AppendLine("Time,Fuel gal,Load mmBtu,Error,CoFiring,Ramping,LowLoad");
								break;
							}
					}
				}
				else if (baseline.GhrUnitsOfMeasureCode != GHRUnitsOfMeasureCodeType.None)
				{
					switch (baseline.GhrUnitsOfMeasureCode)
					{
						case GHRUnitsOfMeasureCodeType.None:
							{
								OSB.AppendLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case GHRUnitsOfMeasureCodeType.BTU_kBTU:
							{
								OSB.AppendLine("Time,Fuel btu,Load kbtu,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case GHRUnitsOfMeasureCodeType.BTU_KW:
							{
								OSB.AppendLine("Time,Fuel btu,Load KW,Error,CoFiring,Ramping,LowLoad");
								break;
							}

						case GHRUnitsOfMeasureCodeType.BTU_lb:
							{
								OSB.AppendLine("Time,Fuel btu,Load lb,Error,CoFiring,Ramping,LowLoad");
								break;
							}
					}
				}
				else
				{
					OSB.AppendLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad");
				}
				// One line per hour of the shared range. Hours with a MODC value write the time,
				// the fuel value (the flow when MODC is zero, NOT QA otherwise), the load, the
				// percent difference or NOT QA, and three True/False flags. Hours without one
				// write only the time and six empty fields. Example line: 2023/04/01
				// 05:00,125.4,310,2.1,False,True,False.
				for (int retIdx = 0, loopTo = intHourCount - 1; retIdx <= loopTo; retIdx++)
				{
					var dtHour = dpanFFTLCoFireFuel.TimestampForIndex(retIdx);
					TermiteDecimal refValue1;
					refValue1 = new TermiteDecimal();
					TermiteDecimal refValue2;
					refValue2 = new TermiteDecimal();
					refValue1 = dpanFFTLCoFireFuel.GetValue(retIdx);
					//if there is a value for hour then write
					if (refValue1.HasValue)
					{
						// The minutes are always written as 00.
						OSB.Append(dtHour.ToString("yyyy/MM/dd HH:00"));
						OSB.Append(",");
						if (refValue1.GetValueOrDefault() == decimal.Zero)
						{
							refValue2 = dpanFFTLFuel.GetValue(retIdx);
							if (refValue2.HasValue)
							{
								OSB.Append(refValue2.GetValueOrDefault());
							}
							else
							{
								OSB.Append("NOT QA");
							}
						}
						else
						{
							OSB.Append("NOT QA");
						}
						OSB.Append(",");
						OSB.Append(dpanFFTLLoad.GetValue(retIdx).GetValueOrDefault());
						OSB.Append(",");
						refValue2 = dpanFFTLError.GetValue(retIdx);
						refValue1 = (TermiteDecimal)refValue2.GetValueOrDefault();
						if (refValue2.HasValue)
						{
							OSB.Append(refValue2.GetValueOrDefault());
						}
						else
						{
							OSB.Append("NOT QA");
						}
						OSB.Append(",");
						if (dpabFFTLCoFireFlag.GetValue(retIdx))
						{
							OSB.Append("True,");
						}
						else
						{
							OSB.Append("False,");
						}
						if (dpabFFTLRampingFlag.GetValue(retIdx))
						{
							OSB.Append("True,");
						}
						else
						{
							OSB.Append("False,");
						}
						if (dpabFFTLLowLoadFlag.GetValue(retIdx))
						{
							OSB.AppendLine("True");
						}
						else
						{
							OSB.AppendLine("False");
						}
					}
					else
					{
						OSB.AppendLine($"{dtHour:yyyy/MM/dd HH:00},,,,,,");
					}
				}
				return OSB.ToString();
			}
			catch (Exception exCSV)
			{
				MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0248", "Cannot write diagnostic data to CSV document; " + exCSV.Message);
			}
			// Reached only after an exception while formatting.
			return null;
		}
		#endregion

		#region Properties
		/// <summary>
		/// All check summaries from the imported, report and created lists, in that order, skipping
		/// entries with no summary; a new list is built on every read.
		/// </summary>
		public List<TestSummary> QATests
		{
			get
			{
				var TSD = new List<TestSummary>();
				if (mfqadImportedFFTLChecks != null)
				{
					foreach (var qadTmp in mfqadImportedFFTLChecks)
					{
						if (qadTmp.CheckSummary is not null)
							TSD.Add(qadTmp.CheckSummary);
					}
				}

				if (mfqadReportFFTLChecks != null)
				{
					foreach (var qadTmp in mfqadReportFFTLChecks)
					{
						if (qadTmp.CheckSummary is not null)
							TSD.Add(qadTmp.CheckSummary);
					}
				}

				if (mfqadCreatedFFTLChecks != null)
				{
					foreach (var qadTmp in mfqadCreatedFFTLChecks)
					{
						if (qadTmp.CheckSummary is not null)
							TSD.Add(qadTmp.CheckSummary);
					}
				}

				return TSD;
			}
		}
		#endregion
	}
}
