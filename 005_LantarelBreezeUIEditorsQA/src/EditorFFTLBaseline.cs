/*
 * Provides the editor for fuel flow-to-load baselines. A top grid lists baseline test summaries,
 * or in evaluation mode the conflicts found for one of them, and the lower area shows either the
 * selected summary in an FFTLBaseline view or its hourly data. Setup and ChangeEmissionInputs
 * store the monitoring plan and emission inputs and reset the three baseline lists, which
 * LoadTestGrid turns into rows whose Tag is a QAUI_FFBase_RowTagData. Creating a baseline runs on
 * a BackgroundWorker that creates a BreezeRun record, loads emissions and history data, builds the
 * summary and returns it to the UI thread, which caches the loaded data for the next create. The
 * options toolbar edits exclusions, finish time and ratio type on the selected row, and each
 * change calls RecalculateSummary to rebuild that row's summary from its stored hourly data.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xceed.Editors;
using Xceed.Grid;
using Xceed.Grid.Editors;

namespace Lantarel.Breeze.UI.Editors.QA
{
    public partial class EditorFFTLBaseline : System.Windows.Forms.UserControl, IQATestEditor
    {

        // Codes for various objects
        private const string MCONST_XGCFIELD_TESTID = "TestID";
        /// <summary>
        /// Each field key names a grid column and is used both when the column is created and when
        /// its cells are read or written, so changing a string here changes both sides together.
        /// </summary>
        private const string MCONST_XGCFIELD_MID = "MID";
        private const string MCONST_XGCFIELD_DESCRIPTION = "Description";
        private const string MCONST_XGCFIELD_TSTAMP = "TStamp";
        private const string MCONST_XGCFIELD_FLOWVALUE = "FlowValue";
        private const string MCONST_XGCFIELD_HEATVALUE = "HeatValue";
        private const string MCONST_XGCFIELD_LOADVALUE = "LoadValue";
        private const string MCONST_XGCFIELD_COFIRE = "CoFire";
        private const string MCONST_XGCFIELD_RAMPING = "Ramping";
        private const string MCONST_XGCFIELD_LOWLOAD = "LowLoad";
        /// <summary>
        /// The combo item texts double as the values the handlers compare against the combo's Text,
        /// so renaming an item here changes both what is shown and which branch the finish-time and
        /// ratio handlers take.
        /// </summary>
        private const string MCONST_COMBO_DEFAULTFINISH = "Default Finish";
        private const string MCONST_COMBO_SPECIFICFINISH = "Specific Finish";
        private const string MCONST_COMBO_FTL = "Fuel Flow-to-Load";
        private const string MCONST_COMBO_GHR = "Heat Rate Ratio";

        // Structures used internal to this object
        internal class QAUI_FFBase_RowTagData
        {
            /// <summary>
            /// Per-baseline state held as the Tag of a top-grid row: the unit/stack/pipe and fuel
            /// system used to build data keys, the summary and the two tests it was built from, the
            /// hourly data, and the user's recalculation options.
            /// </summary>
            internal Lantarel.Breeze.JsonMonPlan.IUnitStackPipe UnitPipe;
            internal Lantarel.Breeze.JsonMonPlan.IMonitoringSystem FuelSystem;
            internal Lantarel.Breeze.JsonQA.TestSummary BaseSummary;
            internal Lantarel.Breeze.JsonQA.TestSummary AccuracyTestSummary;
            internal Lantarel.Breeze.JsonQA.TestSummary PEITestSummary;
            /// <summary>
            /// Hourly series produced with the summary; LoadHourlyDataGrid and RecalculateSummary
            /// read it by keys built from the ORIS code, pipe ID and fuel code, and SetOptionBar
            /// hides the options toolbar when it is null.
            /// </summary>
            internal Lantarel.Common.General.DPADictionary Data;
            /// <summary>
            /// The exclusion and ratio options start true, the same values the worker assigns to a
            /// new baseline; SetOptionBar shows them on the toolbar and the option handlers write
            /// changes back.
            /// </summary>
            internal bool ExcludeCoFire = true;
            internal bool ExcludeRamping = true;
            internal bool ExcludeLowLoad = true;
            internal bool UseFuelFlow = true;
            /// <summary>
            /// Null means the default finish; a value is the user's specific finish time, passed on
            /// to FuelFlowBaselineFromData.
            /// </summary>
            internal Nullable<System.DateTime> FinishTime;
        }

        /// <summary>
        /// Bundles everything the worker needs into the object passed to RunWorkerAsync, so DoWork
        /// reads its inputs from e.Argument; ReportData and HistoryData carry cached data from an
        /// earlier successful create, or null to make the worker load it.
        /// </summary>
        internal class BGW_CreateFFTLBaselineArgs
        {
            internal Lantarel.Breeze.JsonMonPlan.MonitoringPlan MonitoringPlan;
            internal Lantarel.Breeze.JsonMonPlan.IUnitStackPipe UnitPipe;
            internal string MonitorID;
            internal Lantarel.Breeze.EmissionsMain.InputOptions EmissionMainOptions;
            internal Lantarel.Common.General.DPADictionary ReportData;
            internal Lantarel.Breeze.EmissionsMain.HistoryData HistoryData;

            internal BGW_CreateFFTLBaselineArgs()
            {
            }

            /// <summary>
            /// Stores the plan, the unit/stack/pipe, the monitoring system ID, the emission inputs
            /// and any cached report and history data for the worker.
            /// </summary>
            internal BGW_CreateFFTLBaselineArgs(Lantarel.Breeze.JsonMonPlan.MonitoringPlan mp, Lantarel.Breeze.JsonMonPlan.IUnitStackPipe up, string MID, Lantarel.Breeze.EmissionsMain.InputOptions inputs, Lantarel.Common.General.DPADictionary report, Lantarel.Breeze.EmissionsMain.HistoryData history)
            {
                this.MonitoringPlan = mp;
                this.UnitPipe = up;
                this.MonitorID = MID;
                this.EmissionMainOptions = inputs;
                this.ReportData = report;
                this.HistoryData = history;
            }
        }

        /// <summary>
        /// Carries the worker's outcome to RunWorkerCompleted through e.Result; CheckData is set
        /// only when a summary was built, and Failed selects the FAIL status written to the run
        /// record.
        /// </summary>
        internal class BGW_CreateFFTLResults
        {
            internal QAUI_FFBase_RowTagData CheckData;
            internal Lantarel.Common.General.DPADictionary ReportData;
            internal Lantarel.Breeze.EmissionsMain.HistoryData HistoryData;
            /// <summary>
            /// Stays null until the worker creates a run record; a non-empty value gates both the
            /// QA document write and the final status update.
            /// </summary>
            internal Nullable<System.Guid> BreezeRunRecordId;
            internal bool Failed;
        }

        // ======================================
        // Private/Local working values
        // ======================================

        // Non-visual objects.
        private Xceed.Grid.TextRow MCONST_XGCROW_NOCHECKS = new Xceed.Grid.TextRow("No Fuel Flow-to-Load Baselines Found");
        /// <summary>
        /// Placeholder text rows added as header rows when the top grid has no baselines or no
        /// conflicts; each load routine clears the header rows before deciding whether to add one.
        /// </summary>
        private Xceed.Grid.TextRow MCONST_XGCROW_NOCONFLICTS = new Xceed.Grid.TextRow("No Conflicts Found");
        /// <summary>
        /// Assigned as the DataComparer of the flow, heat and load columns, whose cells hold
        /// strings rather than numbers.
        /// </summary>
        private QAUIUtilities.TextNumberComparer mComparer = new QAUIUtilities.TextNumberComparer();

        // Objects passed to this editor, used for opening and editing the baseline data.
        private Lantarel.Breeze.JsonMonPlan.MonitoringPlan mMonPlan;
        /// <summary>
        /// mMonPlan and mEMInputs come from Setup and ChangeEmissionInputs; mReportData and
        /// mHistory cache the data loaded by the last successful create so a later create can skip
        /// reloading, and both are cleared when inputs change or a create is cancelled.
        /// </summary>
        private Lantarel.Breeze.EmissionsMain.InputOptions mEMInputs;
        private Lantarel.Common.General.DPADictionary mReportData;
        private Lantarel.Breeze.EmissionsMain.HistoryData mHistory;

        // QATestSummary objects to hold/manage data.
        private List<QAUI_FFBase_RowTagData> mfbadImportedFFTLBases = new List<QAUI_FFBase_RowTagData>();
        /// <summary>
        /// Three sources of baselines, listed by LoadTestGrid in the order report, imported,
        /// created; a successful create appends to the report list, and deleting a row removes its
        /// tag object from whichever list holds it.
        /// </summary>
        private List<QAUI_FFBase_RowTagData> mfbadReportFFTLBases = new List<QAUI_FFBase_RowTagData>();
        private List<QAUI_FFBase_RowTagData> mfbadCreatedFFTLBases = new List<QAUI_FFBase_RowTagData>();
        /// <summary>
        /// The baseline whose hourly data or conflicts are being shown; it is taken from the
        /// selected row when Data or Evaluate is checked, and used to find and reselect that row
        /// after evaluation.
        /// </summary>
        private QAUI_FFBase_RowTagData mFFTLBaseToCheck;

        // Local tracking
        private List<BackgroundWorker> mBackGroundWorkers = new List<BackgroundWorker>();

        // ================================================
        // Initialization Routines
        // ================================================
        public EditorFFTLBaseline() : base()
        {
            // InitializeComponent has to run first, because InitializeToolStripItems and the grid
            // set-up work on the controls it creates.
            InitializeComponent();
            InitializeToolStripItems();

            // The data and summary panels share one parent and are both docked to fill it, so only
            // their Visible flags decide which one shows; tsbData_CheckStateChanged swaps them.
            pnlFFTLTestData.Visible = false;
            pnlFFTLTestData.Dock = DockStyle.Fill;
            pnlFFTLTestSummary.Visible = true;
            pnlFFTLTestSummary.Dock = DockStyle.Fill;
            pnlFFTLTopData.Visible = true;
            pnlFFTLTopData.Dock = DockStyle.Fill;

            // The top grid starts in the test-list layout; evaluation mode later rebuilds it in
            // the conflict layout.
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
            InitializeFFTLDataGrid();
        }

        private void InitializeToolStripItems()
        {
            // Delete stays disabled until LoadTestGrid finds at least one row.
            tsbDelete.Enabled = false;

            // Selecting the default finish here raises SelectedIndexChanged, but the handler
            // returns at once because the grid has no selected row yet.
            tscmbFinishTime.Items.Add(MCONST_COMBO_DEFAULTFINISH);
            tscmbFinishTime.Items.Add(MCONST_COMBO_SPECIFICFINISH);
            tscmbFinishTime.SelectedItem = MCONST_COMBO_DEFAULTFINISH;
            tstbFinishTime.Text = "";
            tstbFinishTime.Visible = false;
            tsbRefreshFinish.Visible = false;

            // Fuel flow-to-load is the default ratio, matching UseFuelFlow being true on new row
            // data.
            tscmbFTLGHR.Items.Add(MCONST_COMBO_FTL);
            tscmbFTLGHR.Items.Add(MCONST_COMBO_GHR);
            tscmbFTLGHR.SelectedItem = MCONST_COMBO_FTL;

            // With no data, SetOptionBar hides the options toolbar until a row with hourly data is
            // shown.
            SetOptionBar(null);

            // The progress bars and cancel buttons are shown only while a create is running.
            tsbBaselinesCancel.Visible = false;
            tspbBaselinesProgress.Visible = false;
            tsbDataCancel.Visible = false;
            tspbDataProgress.Visible = false;
        }

        /// <summary>
        /// Selects the column layout of the top grid: the list of baseline tests, or the conflict
        /// descriptions for one baseline.
        /// </summary>
        private enum GridDisplay
        {
            FFTLBaseTest = 0,
            FFTLBaseConflict = 1
        }

        /// <summary>
        /// Clears the grid and builds the header row and columns for the chosen layout; callers
        /// then reload rows with LoadTestGrid for the test layout or LoadConflictGrid for the
        /// conflict layout.
        /// </summary>
        private void InitializeFFTLBaseGrid(GridDisplay displayType)
        {
            xgcFFTLBases.Clear();
            // Single selection keeps SelectedRows[0] the one baseline that every option and view
            // handler acts on.
            xgcFFTLBases.AllowCellNavigation = false;
            xgcFFTLBases.SelectionMode = SelectionMode.One;
            xgcFFTLBases.Trimming = StringTrimming.EllipsisCharacter;
            xgcFFTLBases.ScrollBars = GridScrollBars.None;

            switch (displayType)
            {
                case GridDisplay.FFTLBaseTest:
                    {
                        var cmRow = new Xceed.Grid.ColumnManagerRow();
                        cmRow.AllowCellNavigation = true;
                        cmRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top;
                        cmRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
                        xgcFFTLBases.FixedHeaderRows.Add((Row)cmRow);

                        // Test layout: read-only test number and monitoring system ID, 120 pixels
                        // each, filled by LoadTestGrid from the row's BaseSummary.
                        var cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_TESTID);
                        cmCol.Title = "Test ID";
                        cmCol.ReadOnly = true;
                        cmCol.Width = 120;
                        xgcFFTLBases.Columns.Add(cmCol);

                        cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_MID);
                        cmCol.Title = "System ID";
                        cmCol.ReadOnly = true;
                        cmCol.Width = 120;
                        xgcFFTLBases.Columns.Add(cmCol);

                        break;
                    }

                case GridDisplay.FFTLBaseConflict:
                    {
                        var cmRow = new Xceed.Grid.ColumnManagerRow();
                        cmRow.AllowCellNavigation = true;
                        cmRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top;
                        cmRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
                        xgcFFTLBases.FixedHeaderRows.Add((Row)cmRow);

                        // Conflict layout: one 300-pixel word-wrapped column, so long conflict
                        // descriptions wrap onto extra lines instead of being cut off.
                        var cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION);
                        cmCol.Title = MCONST_XGCFIELD_DESCRIPTION;
                        cmCol.ReadOnly = true;
                        cmCol.Width = 300;
                        cmCol.Trimming = StringTrimming.Word;
                        cmCol.ClipPartialLine = false;
                        cmCol.WordWrap = true;
                        xgcFFTLBases.Columns.Add(cmCol);

                        break;
                    }
            }
        }

        /// <summary>
        /// Builds the hourly grid's columns once; LoadHourlyDataGrid only clears and adds rows.
        /// </summary>
        private void InitializeFFTLDataGrid()
        {
            xgcFFTLHourlyData.Clear();
            xgcFFTLHourlyData.AllowCellNavigation = false;
            xgcFFTLHourlyData.SelectionMode = SelectionMode.One;
            xgcFFTLHourlyData.Trimming = StringTrimming.EllipsisCharacter;
            xgcFFTLHourlyData.ScrollBars = GridScrollBars.None;

            var cmRow = new Xceed.Grid.ColumnManagerRow();
            cmRow.AllowCellNavigation = true;
            cmRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top;
            cmRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
            xgcFFTLHourlyData.FixedHeaderRows.Add((Row)cmRow);

            // Timestamps are typed as DateTime and shown to the hour, so an entry at 14:00 ends in
            // 14 under the HH format.
            var cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_TSTAMP, typeof(System.DateTime));
            cmCol.FormatSpecifier = "yyyy/MM/dd HH";
            cmCol.Title = "Time";
            cmCol.ReadOnly = true;
            cmCol.Width = 120;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            // The flow, heat and load columns are untyped because LoadHourlyDataGrid writes
            // strings into them, including the text NOT QA.
            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_FLOWVALUE);
            cmCol.Title = "Fuel Flow";
            cmCol.ReadOnly = true;
            cmCol.Width = 100;
            cmCol.DataComparer = mComparer;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_HEATVALUE);
            cmCol.Title = "Heat Rate";
            cmCol.ReadOnly = true;
            cmCol.Width = 100;
            cmCol.DataComparer = mComparer;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_LOADVALUE);
            cmCol.Title = "Load";
            cmCol.ReadOnly = true;
            cmCol.Width = 100;
            cmCol.DataComparer = mComparer;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            // The three flag columns are typed Boolean and receive the bool values read from the
            // flag series.
            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_COFIRE, typeof(System.Boolean));
            cmCol.Title = "Cofiring";
            cmCol.ReadOnly = true;
            cmCol.Width = 60;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_RAMPING, typeof(System.Boolean));
            cmCol.Title = "Ramping";
            cmCol.ReadOnly = true;
            cmCol.Width = 60;
            xgcFFTLHourlyData.Columns.Add(cmCol);

            cmCol = new Xceed.Grid.Column(MCONST_XGCFIELD_LOWLOAD, typeof(System.Boolean));
            cmCol.Title = "Low Load";
            cmCol.ReadOnly = true;
            cmCol.Width = 60;
            xgcFFTLHourlyData.Columns.Add(cmCol);
        }

        /// <summary>
        /// Resets the editor for a new plan and inputs. Any worker still tracked has its handlers
        /// detached and is dropped from the list, so its later completion never reaches this
        /// control, and the create controls and cursor are restored.
        /// </summary>
        public void Setup(Lantarel.Breeze.JsonMonPlan.MonitoringPlan mpMonPlan, Lantarel.Breeze.EmissionsMain.InputOptions emmInputs)
        {
            if (mBackGroundWorkers.Count > 0)
            {
                while (mBackGroundWorkers.Count > 0)
                {
                    var bgw = mBackGroundWorkers[0];
                    bgw.RunWorkerCompleted -= BGW_CreateFFTLBaselineComplete;
                    bgw.ProgressChanged -= BGW_CreateFFTLBaselineProgress;
                    bgw.DoWork -= BGW_CreateFFTLBaselineMain;
                    // Each create adds its own subscription of the cancel handler, so one
                    // subscription is removed for each worker dropped here.
                    this.tsbBaselinesCancel.Click -= BGW_CreateFFTLBaselineCancel;
                    mBackGroundWorkers.Remove(bgw);
                }

                tsbBaselinesCancel.Visible = false;
                tspbBaselinesProgress.Visible = false;
                tsbCreate.Enabled = true;
                Cursor = Cursors.Default;
            }

            SetOptionBar(null);

            mMonPlan = mpMonPlan;
            mEMInputs = emmInputs;
            mReportData = null;
            mHistory = null;
            // If either button is checked, unchecking it here runs its CheckStateChanged handler,
            // which puts back the summary panel or the test-list layout before the lists are
            // reset.
            tsbEvaluate.CheckState = CheckState.Unchecked;
            tsbData.CheckState = CheckState.Unchecked;

            // A missing input or plan raises a warning, resets the test grid, clears the summary
            // view and disables the whole control.
            if (mEMInputs == null)
            {
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BUIQA-0041", "Cannot load FFTL editor, emission input options not supplied.");
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
                FftlBase.QATestSummaryData = null;
                this.Enabled = false;
                return;
            }

            if (mMonPlan == null)
            {
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BUIQA-0042", "Cannot load FFTL editor, Monitoring Plan is not supplied.");
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
                FftlBase.QATestSummaryData = null;
                this.Enabled = false;
                return;
            }

            // Clearing all three lists and the summary view before LoadTestGrid leaves the grid
            // showing the no-baselines placeholder.
            mfbadImportedFFTLBases.Clear();
            mfbadReportFFTLBases.Clear();
            mfbadCreatedFFTLBases.Clear();
            mFFTLBaseToCheck = null;
            FftlBase.QATestSummaryData = null;

            xgcFFTLBases.DataRows.Clear();
            LoadTestGrid();
        }

        /// <summary>
        /// Applies new emission inputs. Cached report and history data are discarded on every call,
        /// while the baseline lists are reset only when the inputs identify a different unit,
        /// quarter or site.
        /// </summary>
        public void ChangeEmissionInputs(Lantarel.Breeze.EmissionsMain.InputOptions emmInputs)
        {
            bool fireSetup = false;

            mReportData = null;
            mHistory = null;
            tsbEvaluate.CheckState = CheckState.Unchecked;
            tsbData.CheckState = CheckState.Unchecked;

            if (emmInputs == null)
            {
                // Null inputs leave the previous mEMInputs in place and fireSetup false, so only
                // the warning, grid reset and disabling happen.
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BUIQA-0043", "Cannot load Fuel Flow-to-Load editor, emission input options not supplied.");
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
                FftlBase.QATestSummaryData = null;
                this.Enabled = false;
            }
            else
            {
                // fireSetup is true when there were no earlier inputs or any of ORIS, UnitID,
                // FirstDateInQuarter or SQLSiteID differ; CompareString with false compares text
                // case-sensitively, so unit IDs a1 and A1 count as different.
                if (mEMInputs == null || !(mEMInputs.ORIS == emmInputs.ORIS && Operators.CompareString(mEMInputs.UnitID, emmInputs.UnitID, false) == 0 && mEMInputs.FirstDateInQuarter == emmInputs.FirstDateInQuarter && Operators.CompareString(mEMInputs.SQLSiteID, emmInputs.SQLSiteID, false) == 0))
                {
                    fireSetup = true;
                }
                mEMInputs = emmInputs;
            }

            // The plan check runs on both branches, so a missing plan disables the control even
            // when the inputs are valid.
            if (mMonPlan == null)
            {
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BUIQA-0044", "Cannot load Fuel Flow-to-Load editor, Monitoring Plan is not supplied.");
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
                FftlBase.QATestSummaryData = null;
                this.Enabled = false;
                return;
            }

            if (fireSetup)
            {
                mfbadImportedFFTLBases.Clear();
                mfbadReportFFTLBases.Clear();
                mfbadCreatedFFTLBases.Clear();
                mFFTLBaseToCheck = null;
                FftlBase.QATestSummaryData = null;
                SetOptionBar(null);

                xgcFFTLBases.DataRows.Clear();
                LoadTestGrid();
            }
        }

        // ================================================
        // Load routines
        // ================================================

        private void LoadTestGrid()
        {
            // Adds one row per baseline that has a summary, reading the report, imported and
            // created lists in that order; entries with a null BaseSummary, such as one cleared by
            // a failed recalculation, are skipped. Callers clear DataRows first, since only header
            // rows are cleared here.
            int grdRows = 0;
            xgcFFTLBases.HeaderRows.Clear();

            if (mfbadReportFFTLBases != null)
            {
                foreach (var baseData in mfbadReportFFTLBases)
                {
                    if (baseData.BaseSummary != null)
                    {
                        var dr = xgcFFTLBases.DataRows.AddNew();
                        // The row Tag holds the same data object as the list entry, so option
                        // edits on the selected row change the list entry too, and delete and
                        // reselection find it by reference.
                        dr.Tag = baseData;
                        dr.Cells[MCONST_XGCFIELD_TESTID].Value = baseData.BaseSummary.TestNumber;
                        dr.Cells[MCONST_XGCFIELD_MID].Value = baseData.BaseSummary.MonitoringSystemId;
                        dr.IsSelected = false;
                        grdRows += 1;
                        // EndEdit commits the new row once its cells are filled.
                        dr.EndEdit();
                    }
                }
            }

            if (mfbadImportedFFTLBases != null)
            {
                foreach (var baseData in mfbadImportedFFTLBases)
                {
                    if (baseData.BaseSummary != null)
                    {
                        var dr = xgcFFTLBases.DataRows.AddNew();
                        dr.Tag = baseData;
                        dr.Cells[MCONST_XGCFIELD_TESTID].Value = baseData.BaseSummary.TestNumber;
                        dr.Cells[MCONST_XGCFIELD_MID].Value = baseData.BaseSummary.MonitoringSystemId;
                        dr.IsSelected = false;
                        grdRows += 1;
                        dr.EndEdit();
                    }
                }
            }

            if (mfbadCreatedFFTLBases != null)
            {
                foreach (var baseData in mfbadCreatedFFTLBases)
                {
                    if (baseData.BaseSummary != null)
                    {
                        var dr = xgcFFTLBases.DataRows.AddNew();
                        dr.Tag = baseData;
                        dr.Cells[MCONST_XGCFIELD_TESTID].Value = baseData.BaseSummary.TestNumber;
                        dr.Cells[MCONST_XGCFIELD_MID].Value = baseData.BaseSummary.MonitoringSystemId;
                        dr.IsSelected = false;
                        grdRows += 1;
                        dr.EndEdit();
                    }
                }
            }

            // With no rows the placeholder is shown and every per-baseline control is disabled.
            if (grdRows == 0)
            {
                xgcFFTLBases.HeaderRows.Add(MCONST_XGCROW_NOCHECKS);
                tsbDelete.Enabled = false;
                FftlBase.QATestSummaryData = null;
                tsbEvaluate.Enabled = false;
                tsbData.Enabled = false;
                SetOptionBar(null);
            }
            else
            {
                // Deselects every row but the last, then makes the last row current and selected;
                // with 3 rows, indices 0 and 1 are deselected and index 2 becomes current.
                for (int i = 0, loopTo = xgcFFTLBases.DataRows.Count - 2; i <= loopTo; i++)
                    ((DataRow)xgcFFTLBases.DataRows[i]).IsSelected = false;

                xgcFFTLBases.CurrentRow = (Xceed.Grid.Row)xgcFFTLBases.DataRows[xgcFFTLBases.DataRows.Count - 1];
                if (xgcFFTLBases.CurrentRow.CanBeSelected)
                    xgcFFTLBases.CurrentRow.IsSelected = true;

                // Shows the current row's summary, enabling Evaluate only when it has a summary
                // and Data only when hourly data exists.
                if (xgcFFTLBases.CurrentRow.Tag is QAUI_FFBase_RowTagData theData)
                {
                    FftlBase.QATestSummaryData = theData.BaseSummary;
                    tsbEvaluate.Enabled = FftlBase.QATestSummaryData is object;
                    tsbData.Enabled = theData.Data is object;
                    SetOptionBar(theData);
                }
                else
                {
                    FftlBase.QATestSummaryData = null;
                    tsbEvaluate.Enabled = false;
                    tsbData.Enabled = false;
                    SetOptionBar(null);
                }

                tsbDelete.Enabled = true;
            }
        }

        /// <summary>
        /// Fills the hourly grid for mFFTLBaseToCheck; with no baseline or no hourly data it
        /// returns before clearing, leaving any earlier rows in place.
        /// </summary>
        private void LoadHourlyDataGrid()
        {
            if (mFFTLBaseToCheck is null || mFFTLBaseToCheck.Data == null)
                return;

            // Each series is looked up by a key built from the plan's ORIS code, the pipe ID, the
            // fuel code and one parameter; the as casts yield null for a series of another type.
            var CT1 = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.HourlyFuelFlow)) as Lantarel.Common.General.DPANumeric<Lantarel.Common.General.TermiteDecimal>;
            var CT2 = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.HourlyHeatInput)) as Lantarel.Common.General.DPANumeric<Lantarel.Common.General.TermiteDecimal>;
            // SP is keyed through DataPrep_FFTLCheck and its Load parameter, while the other six
            // series use DataPrep_FFTLBaseline keys; its per-hour value decides whether an hour is
            // listed.
            var SP = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLCheck.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLCheck.FuelFlowToLoadParamEnum.Load)) as Lantarel.Common.General.DPANumeric<Lantarel.Common.General.TermiteDecimal>;
            var LOAD = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.HourlyLoad)) as Lantarel.Common.General.DPANumeric<Lantarel.Common.General.TermiteDecimal>;
            var CT = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.IsHourCofiring)) as Lantarel.Common.General.DPA<bool>;
            var RAMP = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.IsHourRamping)) as Lantarel.Common.General.DPA<bool>;
            var LL = mFFTLBaseToCheck.Data.get_ItemOrNothing(Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.AssembleFFTLDataKey(mMonPlan.OrisCode, mFFTLBaseToCheck.UnitPipe.Id_, mFFTLBaseToCheck.FuelSystem.FuelCode, Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineParamEnum.IsHourInLowLoadRange)) as Lantarel.Common.General.DPA<bool>;

            xgcFFTLHourlyData.DataRows.Clear();

            // Without a load series there are no timestamps to list, so the grid stays empty.
            if (LOAD == null)
                return;

            // The last hour shown is the summary's end hour when it has one, otherwise the last
            // load entry; for a 200-hour load series with no end hour, indices 0 to 199 are
            // listed.
            int lastIndex = -1;
            if (mFFTLBaseToCheck.BaseSummary != null && mFFTLBaseToCheck.BaseSummary.EndDateHour_ is object)
                lastIndex = LOAD.IndexForTimestamp(mFFTLBaseToCheck.BaseSummary.EndDateHour_ ?? default);
            else
                lastIndex = LOAD.Count - 1;
            
            for (int i = 0, loopTo = lastIndex; i <= loopTo; i++)
            {
                // Timestamps come from the load series by index, and every other series is read at
                // the same index i.
                System.DateTime tstamp = LOAD.TimestampForIndex(i);
                var l = SP.GetValue(i);

                // Only hours where SP has a value get a row. When that value is zero the flow and
                // heat values are shown, with NOT QA for either one that is missing; any other
                // value shows NOT QA in both columns.
                if (l.HasValue)
                {
                    var dr = xgcFFTLHourlyData.DataRows.AddNew();
                    dr.Cells[MCONST_XGCFIELD_TSTAMP].Value = tstamp;

                    if (l.GetValueOrDefault() == 0m)
                    {
                        var theValue = CT1.GetValue(i);
                        string txtValue;
                        if (theValue.HasValue)
                        {
                            txtValue = theValue.GetValueOrDefault().ToString();
                        }
                        else
                            txtValue = "NOT QA";
                        dr.Cells[MCONST_XGCFIELD_FLOWVALUE].Value = txtValue;

                        theValue = CT2.GetValue(i);
                        if (theValue.HasValue)
                        {
                            txtValue = theValue.GetValueOrDefault().ToString();
                        }
                        else
                            txtValue = "NOT QA";
                        dr.Cells[MCONST_XGCFIELD_HEATVALUE].Value = txtValue;
                    }
                    else
                    {
                        dr.Cells[MCONST_XGCFIELD_FLOWVALUE].Value = "NOT QA";
                        dr.Cells[MCONST_XGCFIELD_HEATVALUE].Value = "NOT QA";
                    }

                    // Load is shown for every listed hour, with a missing value written as 0
                    // through GetValueOrDefault.
                    dr.Cells[MCONST_XGCFIELD_LOADVALUE].Value = LOAD.GetValue(i).GetValueOrDefault().ToString();
                    dr.Cells[MCONST_XGCFIELD_COFIRE].Value = CT.GetValue(i);
                    dr.Cells[MCONST_XGCFIELD_RAMPING].Value = RAMP.GetValue(i);
                    dr.Cells[MCONST_XGCFIELD_LOWLOAD].Value = LL.GetValue(i);
                    dr.EndEdit();
                }
            }
        }

        /// <summary>
        /// Runs the baseline check for mFFTLBaseToCheck and lists each conflict description; with
        /// no baseline the list stays empty and the no-conflicts placeholder is shown.
        /// </summary>
        private void LoadConflictGrid()
        {
            var myConflictList = new List<Lantarel.Breeze.QACertMain.DataCheck_FFTLCommon.FFTLConflicts>();

            if (mFFTLBaseToCheck != null)
            {
                // CheckFFTLBaseline takes lists, so each summary is wrapped in a one-entry list;
                // the accuracy or PEI entry is null when no such test was found.
                var tSums = new List<Lantarel.Breeze.JsonQA.TestSummary>();
                tSums.Add(mFFTLBaseToCheck.BaseSummary);
                var aSums = new List<Lantarel.Breeze.JsonQA.TestSummary>();
                aSums.Add(mFFTLBaseToCheck.AccuracyTestSummary);
                var pSums = new List<Lantarel.Breeze.JsonQA.TestSummary>();
                pSums.Add(mFFTLBaseToCheck.PEITestSummary);
                Lantarel.Breeze.QACertMain.DataCheck_FFTLBaseline.CheckFFTLBaseline(mMonPlan, tSums, aSums, pSums, myConflictList);
            }

            int grdRow = 0;
            // Only header rows are cleared here; callers clear or rebuild the data rows before
            // calling.
            xgcFFTLBases.HeaderRows.Clear();
            foreach (var conflict in myConflictList)
            {
                var dr = xgcFFTLBases.DataRows.AddNew();
                dr.Cells[MCONST_XGCFIELD_DESCRIPTION].Value = conflict.Description;
                grdRow += 1;
                dr.EndEdit();
            }

            if (grdRow == 0)
                xgcFFTLBases.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS);
        }

        // ================================================
        // Base Summary Object Create/Load/Save routines
        // ================================================

        private void tsbCreate_Click(object sender, System.EventArgs e)
        {
            // The quarter's last date-time, when inputs exist, is handed to the fuel system
            // picker; a null selection starts nothing.
            System.DateTime? lastTstamp = null;
            if (mEMInputs is object)
                lastTstamp = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(mEMInputs.FirstDateInQuarter);

            // The selection carries the unit/stack/pipe and monitoring system whose ID the worker
            // builds the baseline for.
            var sysSel = QAUIUtilities.SelectFuelSystem(mMonPlan, lastTstamp, true);
            if (sysSel is object)
                CreateFFTLBaseline(sysSel);
        }

        /// <summary>
        /// Locks navigation, options, create and delete, shows the progress bar and cancel button,
        /// then starts a worker; BGW_CreateFFTLBaselineComplete undoes the locking.
        /// </summary>
        private void CreateFFTLBaseline(QAUIUtilities.MonSysUSP_Selection monsys)
        {
            Cursor = Cursors.WaitCursor;
            tsbNext.Enabled = false;
            tsbPrevious.Enabled = false;
            tsbEvaluate.Enabled = false;
            tsbData.Checked = false;
            tsbData.Enabled = false;
            SetOptionBar(null);
            tsbCreate.Enabled = false;
            tsbDelete.Enabled = false;
            tsbBaselinesCancel.Visible = true;
            tspbBaselinesProgress.Value = 0;
            tspbBaselinesProgress.Visible = true;
            FftlBase.QATestSummaryData = null;

            if (monsys is object)
            {
                var bgWorker = new BackgroundWorker();
                // ReportProgress and CancelAsync throw unless these two options are switched on,
                // and the worker and cancel handler call both.
                bgWorker.WorkerReportsProgress = true;
                bgWorker.WorkerSupportsCancellation = true;
                // The worker is tracked before it starts, because the completion handler only acts
                // on workers still in mBackGroundWorkers.
                mBackGroundWorkers.Add(bgWorker);
                bgWorker.DoWork += BGW_CreateFFTLBaselineMain;
                bgWorker.RunWorkerCompleted += BGW_CreateFFTLBaselineComplete;
                bgWorker.ProgressChanged += BGW_CreateFFTLBaselineProgress;
                // One cancel subscription is added per worker; the completion handler removes one
                // again.
                this.tsbBaselinesCancel.Click += BGW_CreateFFTLBaselineCancel;

                // mReportData and mHistory, cached from an earlier successful create, go to the
                // worker so it can skip reloading emissions data.
                var args = new BGW_CreateFFTLBaselineArgs(mMonPlan, monsys.UnitStackPipe, monsys.MonitorSystem.MonitoringSystemId, mEMInputs, mReportData, mHistory);
                bgWorker.RunWorkerAsync(args);
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread: sets up database access, creates and marks a BreezeRun
        /// record, loads emissions and history data unless cached data was passed in, picks the
        /// accuracy and PEI tests, builds the summary, stores it as a QA document and writes the
        /// final run status. Each stage checks CancellationPending so a cancel skips the rest.
        /// </summary>
        private void BGW_CreateFFTLBaselineMain(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            var bgw = sender as BackgroundWorker;
            var args = e.Argument as BGW_CreateFFTLBaselineArgs;
            // results starts with Failed false and no data; each failing stage sets Failed.
            var results = new BGW_CreateFFTLResults();
            bool tstatus = true;

            try
            {
                // Without a worker or arguments nothing is reported and e.Result stays null, which
                // the completion handler treats as a failed create.
                if (bgw is null || args is null)
                    return;

                // Progress values are percentages for the baselines progress bar, and the text
                // becomes its tooltip.
                bgw.ReportProgress(1, "Setting up database connections");
                // The DBIL object is disposed when the using block ends, after the final run
                // status has been written.
                using (var dbilMain = Lantarel.Breeze.Shared.DbilHelperMethods.GetDbilMain("BUIQA-0215", args.EmissionMainOptions.SQLSiteID, args.EmissionMainOptions.SQLConfigConnection, args.EmissionMainOptions.SQLDataConnection, args.EmissionMainOptions.SQLShortTermDataConnection, args.EmissionMainOptions.SQLRealtimeConnection, args.EmissionMainOptions.SQLBreezeConnection))
                {
                    if (dbilMain is null)
                    {
                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0216", "Cannot set up database connections; cannot set up DBIL");
                        // Setting e.Cancel makes RunWorkerCompleted report Cancelled, so the
                        // completion handler discards the results and clears the cached data.
                        e.Cancel = true;
                        results.Failed = true;
                    }

                    // ' Set up the BreezeRun record
                    if (!bgw.CancellationPending && tstatus)
                    {
                        bgw.ReportProgress(2, "Creating BreezeRun record...");
                        // A null record ID becomes Guid.Empty, which marks the record as not
                        // created.
                        args.EmissionMainOptions.BreezeRunRecordId = dbilMain.CedarDBBreeze.CreateBreezeRunRecord(args.EmissionMainOptions.SQLSiteID, args.EmissionMainOptions.ORIS, args.EmissionMainOptions.UnitID, args.EmissionMainOptions.FirstDateInQuarter, null, "QA_FF2LBAS", "") ?? Guid.Empty;
                        if (args.EmissionMainOptions.BreezeRunRecordId == Guid.Empty)
                        {
                            e.Cancel = true;
                            results.Failed = true;
                        }

                        // The ID is copied into results even when empty; the final status update
                        // runs only for a non-empty ID.
                        results.BreezeRunRecordId = args.EmissionMainOptions.BreezeRunRecordId;
                        // A log document record is added only when the inputs name a log document.
                        if (args.EmissionMainOptions.BreezeRunRecordId != Guid.Empty && !string.IsNullOrWhiteSpace(args.EmissionMainOptions.LogDocName))
                        {
                            dbilMain.CedarDBBreeze.CreateBreezeRunDocumentRecord(args.EmissionMainOptions.SQLSiteID, args.EmissionMainOptions.BreezeRunRecordId, "LOG", args.EmissionMainOptions.LogDocName, "text/plain", string.Empty);
                        }
                    }

                    if (!bgw.CancellationPending && tstatus)
                    {
                        bgw.ReportProgress(4, "Updating BreezeRun record...");
                        // Marks the run INPROGRESS; the final block replaces this with OK, FAIL or
                        // CANCEL.
                        if (!WriteRunResultToRunRecord(dbilMain, args.EmissionMainOptions.SQLSiteID, args.EmissionMainOptions.BreezeRunRecordId, "INPROGRESS"))
                        {
                            e.Cancel = true;
                            results.Failed = true;
                        }
                    }

                    // Load emisison data
                    if (!bgw.CancellationPending && (args.ReportData is null || args.HistoryData is null))
                    {
                        // A new EmissionsMain loader is used only when cached report or history
                        // data is missing; it is configured from the same InputOptions, including
                        // the run record ID set above.
                        var EMMain = new Lantarel.Breeze.EmissionsMain.Main();
                        EMMain.SetInputOptions(args.EmissionMainOptions);

                        try
                        {
                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(12, "Loading CeDAR...");
                                // The loader's Step methods run in this fixed order, each only
                                // while no cancel is pending and every earlier step returned true;
                                // a false return sets tstatus false, cancels the run and marks it
                                // failed.
                                tstatus = EMMain.Step01_LoadCedarDI();
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(15, "Loading monitor plan...");
                                tstatus = tstatus ? EMMain.Step02_LoadMonPlan() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(16, "Verifying input options...");
                                tstatus = tstatus ? EMMain.Step03_VerifyInputOptions() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(16, "Copying input options...");
                                tstatus = tstatus ? EMMain.Step04_CopyInputOptions() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(17, "Loading Breeze hourly configuration...");
                                // Once the hourly configuration loads, the Acid Rain Program flag
                                // from the loader's plan is copied onto the plan passed in args.
                                tstatus = tstatus ? EMMain.Step05_LoadBreezeHourlyConfig() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                                else
                                    args.MonitoringPlan.ReportsAcidRainProgram_ = EMMain.MonPlan.ReportsAcidRainProgram_;
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(20, "Loading raw hourly data...");
                                tstatus = tstatus ? EMMain.Step06_ImportRawHourlyData() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(50, "Preparing unit hourly data...");
                                tstatus = tstatus ? EMMain.Step13_PrepareHourlyUnitData() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(52, "Preparing Appendix D hourly data...");
                                tstatus = tstatus ? EMMain.Step14_PrepareHourlyData_AppendixD() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(54, "Loading Appendix D history data...");
                                tstatus = tstatus ? EMMain.Step15_Load3YearsHistoryData_AppendixD() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(56, "Preparing Appendix D hourly data and substitute data...");
                                tstatus = tstatus ? EMMain.Step16_PrepareHourlyData_AppendixD() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(58, "Preparing CEM hourly data (stage 1/5)...");
                                tstatus = tstatus ? EMMain.Step17_PrepareHourlyData_CEM() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            if (!bgw.CancellationPending && tstatus)
                            {
                                bgw.ReportProgress(60, "Loading CEM history data (stage 2/5)...");
                                tstatus = tstatus ? EMMain.Step18_Load3YearsHistoryData_CEM() : false;
                                if (!tstatus)
                                {
                                    e.Cancel = true;
                                    results.Failed = true;
                                }
                            }

                            // Progress 64 with empty text leaves the tooltip unchanged, since the
                            // progress handler ignores blank text.
                            bgw.ReportProgress(64, "");
                            // Results hold the loaded data only when every step succeeded;
                            // otherwise both are null and the run is marked failed.
                            if (tstatus)
                            {
                                results.ReportData = EMMain.ReportHourlyData;
                                results.HistoryData = EMMain.HistoryData;
                            }
                            else
                            {
                                results.ReportData = null;
                                results.HistoryData = null;
                                results.Failed = true;
                            }
                        }
                        catch (Exception eLoadError)
                        {
                            // Any exception from the loader is reported and treated as a failed
                            // run with no data.
                            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0045", "Cannot create FFTL baseline; Error loading emissions data; " + eLoadError.Message);
                            results.ReportData = null;
                            results.HistoryData = null;
                            results.Failed = true;
                        }
                    }
                    else
                    {
                        // Use the data passed in.
                        results.ReportData = args.ReportData;
                        results.HistoryData = args.HistoryData;
                    }

                    // ' Load history data
                    if (results.HistoryData is null)
                    {
                        // When history data is still missing, a new HistoryData is built from
                        // mEMInputs, read here on the worker thread, and its emission and QA
                        // documents are parsed; a false from either parse leaves both report and
                        // history null.
                        results.HistoryData = new Lantarel.Breeze.EmissionsMain.HistoryData(mEMInputs.SQLSiteID, mEMInputs.SQLBreezeConnection, mEMInputs.ORIS, mEMInputs.UnitID);
                        try
                        {
                            if (!results.HistoryData.Loader.DocContainer.ParseEmissionDocs())
                            {
                                results.ReportData = null;
                                results.HistoryData = null;
                            }
                            else if (!results.HistoryData.Loader.DocContainer.ParseQADocs())
                            {
                                results.ReportData = null;
                                results.HistoryData = null;
                            }
                        }
                        catch (Exception eLoadError)
                        {
                            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0046", "Cannot create FFTL baseline; Error parsing emissions or QA history documents. " + eLoadError.Message);
                            results.ReportData = null;
                            results.HistoryData = null;
                            results.Failed = true;
                        }
                    }

                    // The baseline is built only when the monitoring system is found on the pipe
                    // and history data exists; otherwise e.Result is null and the run fails.
                    var usp = args.UnitPipe.FindMonSystem_(args.MonitorID);
                    if (usp is object && results.HistoryData is object)
                    {
                        var checkData = new QAUI_FFBase_RowTagData();
                        if (!bgw.CancellationPending && tstatus)
                        {
                            // The latest matching accuracy or RATA test is found first, because
                            // its end date is what the PEI search compares against.
                            var acctest = FindHistoryMeterAccuracyTest(args.MonitoringPlan, args.UnitPipe, args.MonitorID, args.EmissionMainOptions, results.HistoryData.Loader.DocContainer);
                            Nullable<System.DateTime> tDateOfAccuracyTest = null;
                            if (acctest is object)
                                tDateOfAccuracyTest = acctest.EndDateHourMinute_;
                            // The PEI search receives the accuracy test's end date-hour-minute, or
                            // null when no accuracy or RATA test was found, which turns off its
                            // 30-day rule.
                            var peitest = FindHistoryMeterPEITest(args.MonitoringPlan, args.UnitPipe, args.MonitorID, args.EmissionMainOptions, tDateOfAccuracyTest, results.HistoryData.Loader.DocContainer);

                            // Having neither test raises an error but does not stop the build;
                            // CreateFFTLBaseline then receives both as null.
                            if (acctest is null && peitest is null)
                            {
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, Lantarel.Common.General.UserDisplayLevel.Normal, "BUIQA-0047", "Unable to find any fuel flowmeter QA tests (" + Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERACCURACY.ToString() + ", " + Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERRATA.ToString() + ", or " + Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERPEI.ToString() + ") for system '" + args.MonitorID + "'.");
                            }

                            Lantarel.Breeze.JsonQA.TestSummary thisBaseSum = null;
                            // fftlData starts as an empty dictionary until CreateFFTLBaseline
                            // supplies the hourly data through its out parameter.
                            Lantarel.Common.General.DPADictionary fftlData = new Lantarel.Common.General.DPADictionary();

                            try
                            {
                                // The returned summary and the hourly data dictionary are what the
                                // row keeps for display and later recalculation.
                                thisBaseSum = Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.CreateFFTLBaseline(args.MonitoringPlan, args.UnitPipe, args.MonitorID, acctest, peitest, results.ReportData, results.HistoryData, out fftlData);
                            }
                            catch (Exception eError)
                            {
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BUIQA-0161", "Unable to create Fuel Flow-to-Load Baseline for system '" + usp.MonitoringSystemId + "'.", eError);
                                thisBaseSum = null;
                                results.Failed = true;
                            }

                            // A null summary marks the run failed and leaves CheckData unset, so
                            // the completion handler shows the failure message.
                            if (thisBaseSum is null)
                            {
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, Lantarel.Common.General.UserDisplayLevel.Verbose, "BUIQA-0048", "Cannot create Fuel Flow-to-Load Baseline for system '" + usp.MonitoringSystemId + "'.");
                                results.Failed = true;
                            }
                            else if ((results.BreezeRunRecordId ?? Guid.Empty) != Guid.Empty)
                            {
                                // We have a run record to store the summary in
                                var jQDoc = new Lantarel.Breeze.JsonQA.QualityAssuranceAndCert();
                                // The summary is wrapped in a QA document with the COMMON schema
                                // version, serialised to JSON and saved as a document on the run
                                // record; a failure to serialise or write only raises messages and
                                // does not mark the run failed.
                                jQDoc.OrisCode = mEMInputs.ORIS;
                                jQDoc.Version_ = Lantarel.Breeze.JsonQA.QualityAssuranceAndCert.QASchemaVersionType_.COMMON;
                                jQDoc.TestSummaryData.Add(thisBaseSum);
                                string sJQDoc = "";
                                var jQDocWrapper = new Lantarel.Breeze.JsonQA.QualityAssuranceAndCertWrapper(jQDoc);
                                if (!jQDocWrapper.ToJson(out sJQDoc, false))
                                {
                                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0210", "Unable to serialize QA document");
                                }
                                else
                                {
                                    // Proceed to writing the data...
                                    try
                                    {
                                        System.Guid tDocId;
                                        // The document name is built from the quarter, ORIS code,
                                        // unit ID, the current time and the space-joined test
                                        // types in the document.
                                        string sTT = string.Join(" ", jQDoc.GetTestTypes());
                                        string sDocName = Lantarel.Breeze.ReportGen.DocumentNameFunctions.BuildQAJsonDocName(mEMInputs.FirstDateInQuarter, mEMInputs.ORIS, mEMInputs.UnitID, System.DateTime.Now, sTT);
                                        Nullable<System.Guid> tDocId1;
                                        System.Guid tDocIdEmptyGuid;
                                        tDocId1 = dbilMain.CedarDBBreeze.CreateBreezeRunDocumentRecord(mEMInputs.SQLSiteID, results.BreezeRunRecordId ?? Guid.Empty, "QA", sDocName, "application/json", sJQDoc);
                                        tDocIdEmptyGuid = Guid.Empty;
                                        // A null ID from the write becomes Guid.Empty, which is
                                        // reported as a failed write.
                                        tDocId = tDocId1 ?? tDocIdEmptyGuid;
                                        if (tDocId == Guid.Empty)
                                        {
                                            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0211", "Cannot write QA/cert data to database.");
                                        }
                                        else
                                        {
                                            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Detail, "BUIQA-0212", string.Format("Wrote QA/cert data to BreezeRunDocument record '{0}'.", tDocId));
                                        }
                                    }
                                    catch (Exception e2)
                                    {
                                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0213", "Cannot write QA/cert data to database.", e2.Message);
                                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Detail, "BUIQA-0214", e2.Message, e2.StackTrace);
                                    }
                                }
                            }

                            // ' Save baseline summary
                            checkData.UnitPipe = args.UnitPipe;
                            // The row data keeps the found monitoring system, both source tests
                            // and the hourly data, with every exclusion on, the fuel flow ratio
                            // and the default finish, the same defaults the option toolbar shows.
                            checkData.FuelSystem = usp;
                            checkData.BaseSummary = thisBaseSum;
                            checkData.AccuracyTestSummary = acctest;
                            checkData.PEITestSummary = peitest;
                            checkData.Data = fftlData;
                            checkData.UseFuelFlow = true;
                            checkData.ExcludeCoFire = true;
                            checkData.ExcludeRamping = true;
                            checkData.ExcludeLowLoad = true;
                            checkData.FinishTime = null;
                            // CheckData is set only with a summary, so a failed build yields
                            // results without CheckData.
                            if (checkData.BaseSummary is object)
                                results.CheckData = checkData;
                        }
                        else
                            e.Cancel = true;

                        // e.Result is set even on cancel, but when e.Cancel is true the completion
                        // handler does not read it.
                        e.Result = results;
                    }
                    else
                    {
                        e.Result = null;
                        results.Failed = true;
                    }

                    // Write status to breeze run record
                    if ((results.BreezeRunRecordId ?? Guid.Empty) != Guid.Empty)
                    {
                        // Status precedence: FAIL if any stage failed, else CANCEL if cancellation
                        // was requested or e.Cancel was set, else OK.
                        string sStatus = "OK";
                        if (results is object && results.Failed)
                            sStatus = "FAIL";
                        else if (bgw.CancellationPending || e.Cancel)
                            sStatus = "CANCEL";
                        if (!WriteRunResultToRunRecord(dbilMain, args.EmissionMainOptions.SQLSiteID, results.BreezeRunRecordId ?? Guid.Empty, sStatus))
                        {
                            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0217", "Cannot update BreezeRun record.");
                        }
                    }
                }
            }
            catch (Exception eX1)
            {
                // Exceptions not handled inside are reported and swallowed here, so
                // RunWorkerCompleted sees no Error and reads whatever e.Result holds.
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0218", "Cannot create FFTL baseline.", eX1.Message);
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Detail, "BUIQA-0219", eX1.Message, eX1.StackTrace);
            }
        }

        /// <summary>
        /// Returns true only when a DBIL object is present and UpdateBreezeRunResult reports
        /// success; a null DBIL or any exception gives false instead of throwing.
        /// </summary>
        private bool WriteRunResultToRunRecord(C7mDBIL.Main dbilMain, string cedarSiteID, System.Guid breezeRunRecordId, string resultText)
        {
            bool returnValue;
            try
            {
                bool writeStatus;
                if (dbilMain is null)
                {
                    writeStatus = false;
                }
                else
                {
                    writeStatus = dbilMain.CedarDBBreeze.UpdateBreezeRunResult(cedarSiteID, breezeRunRecordId, resultText);
                }

                returnValue = writeStatus;
            }
            catch
            {
                returnValue = false;
            }

            return returnValue;
        }

        /// <summary>
        /// Runs on the UI thread when a create worker ends; workers no longer in mBackGroundWorkers
        /// are ignored.
        /// </summary>
        private void BGW_CreateFFTLBaselineComplete(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            BGW_CreateFFTLResults results = null;
            var bgw = sender as BackgroundWorker;

            if (mBackGroundWorkers.Contains(bgw))
            {
                // Cancelled must be checked before e.Result, because reading Result of a cancelled
                // run throws; a cancel also drops the cached data so the next create reloads it.
                if (e.Cancelled)
                {
                    mReportData = null;
                    mHistory = null;
                }
                else
                    results = e.Result as BGW_CreateFFTLResults;

                if (results is null || results.CheckData is null)
                {
                    Interaction.MsgBox("Unable to create Fuel Flow-to-Load baseline.", MsgBoxStyle.OkOnly, "breez75");
                }
                else
                {
                    // The new baseline joins the report list, and its report and history data
                    // become the cache passed to the next create.
                    mfbadReportFFTLBases.Add(results.CheckData);
                    mReportData = results.ReportData;
                    mHistory = results.HistoryData;
                }

                if (bgw is object)
                {
                    // Detaches this worker's handlers, including one cancel subscription, and
                    // removes it from the list.
                    bgw.DoWork -= BGW_CreateFFTLBaselineMain;
                    bgw.RunWorkerCompleted -= BGW_CreateFFTLBaselineComplete;
                    bgw.ProgressChanged -= BGW_CreateFFTLBaselineProgress;
                    this.tsbBaselinesCancel.Click -= BGW_CreateFFTLBaselineCancel;
                    mBackGroundWorkers.Remove(bgw);
                }
                else
                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Critical, "BUIQA-0049", "Lost reference to background worker, this should not happen!");

                // Rebuilding the grid makes the last row current; the enable states below then
                // depend on how many rows were loaded.
                xgcFFTLBases.DataRows.Clear();
                LoadTestGrid();

                tspbBaselinesProgress.Visible = false;
                tsbBaselinesCancel.Visible = false;
                // When no rows exist the placeholder is a header row, so DataRows.Count is 0 and
                // delete, data and evaluate stay disabled.
                tsbDelete.Enabled = xgcFFTLBases.DataRows.Count > 0;
                tsbCreate.Enabled = true;
                tsbData.Enabled = xgcFFTLBases.DataRows.Count > 0;
                tsbEvaluate.Enabled = xgcFFTLBases.DataRows.Count > 0;
                tsbNext.Enabled = true;
                tsbPrevious.Enabled = true;
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Moves the progress bar and, for non-blank status text, sets it as the tooltip;
        /// conversion errors are swallowed so a bad UserState does not stop the update.
        /// </summary>
        private void BGW_CreateFFTLBaselineProgress(object sender, System.ComponentModel.ProgressChangedEventArgs e)
        {
            tspbBaselinesProgress.Value = e.ProgressPercentage;
            try
            {
                string text = Conversions.ToString(e.UserState);
                if (!String.IsNullOrWhiteSpace(text))
                {
                    tspbBaselinesProgress.ToolTipText = text;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Requests cancellation of every tracked worker; a worker sees CancellationPending only at
        /// its next stage check, so the step in progress finishes first.
        /// </summary>
        private void BGW_CreateFFTLBaselineCancel(object sender, System.EventArgs e)
        {
            foreach (var bgw in mBackGroundWorkers)
                bgw.CancelAsync();
        }

        /// <summary>
        /// Returns the latest fuel flowmeter accuracy or RATA test for any component of the system,
        /// or null when the system is not on the pipe or no test matches.
        /// </summary>
        private Lantarel.Breeze.JsonQA.TestSummary FindHistoryMeterAccuracyTest(Lantarel.Breeze.JsonMonPlan.MonitoringPlan mp, Lantarel.Breeze.JsonMonPlan.IUnitStackPipe usp, string MID, Lantarel.Breeze.EmissionsMain.InputOptions inputs, Lantarel.Breeze.OfficialData.HistoryDocContainer hdc)
        {
            Lantarel.Breeze.JsonQA.TestSummary returnTestSummary = null;
            System.Collections.Generic.IList<Lantarel.Breeze.JsonQA.TestSummary> meterAccuracyTestList = null;
            System.Collections.Generic.IList<Lantarel.Breeze.JsonQA.TestSummary> meterRATATestList = null;

            var BestMeterAccuracyTest = returnTestSummary;

            var MonSys = usp.FindMonSystem_(MID);
            if (MonSys == null)
                return returnTestSummary;

            if (hdc != null)
            {
                // Both lists come from the history QA documents for the plan's ORIS code and this
                // pipe, passing the quarter's last date-time; without a document container both
                // stay null.
                meterAccuracyTestList = hdc.QACertDocs.GetTestSummarySortedList(mp.OrisCode, usp.Id_, Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERACCURACY, inputs.LastDateTimeInQuarter).Values;
                meterRATATestList = hdc.QACertDocs.GetTestSummarySortedList(mp.OrisCode, usp.Id_, Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERRATA, inputs.LastDateTimeInQuarter).Values;
            }

            if (!(meterAccuracyTestList is null))
            {
                foreach (Lantarel.Breeze.JsonQA.TestSummary thisTestData in meterAccuracyTestList)
                {
                    // A test counts when its ComponentId equals any component ID of the system;
                    // the inner break stops at the first match, so each test is weighed once.
                    foreach (var thisMonSystemComponentData in MonSys.MonitoringSystemComponentData)
                    {
                        if (Operators.CompareString(thisTestData.ComponentId, thisMonSystemComponentData.ComponentId, false) == 0)
                        {
                            // The first matching test becomes the best; later ones replace it only
                            // when their effective end is later.
                            if (BestMeterAccuracyTest is null)
                            {
                                BestMeterAccuracyTest = thisTestData;
                                break;
                            }
                            else
                            {
                                Lantarel.Breeze.JsonQA.FuelFlowmeterAccuracy tData = null;

                                // An accuracy test's effective end is the reinstallation hour from
                                // its first accuracy data entry when one is recorded, otherwise
                                // its end date-hour-minute; a missing end counts as
                                // DateTime.MinValue.
                                System.DateTime thisTestEndDate = thisTestData.EndDateHourMinute_ ?? default;
                                if (thisTestData.FuelFlowmeterAccuracyData.Count > 0)
                                    tData = thisTestData.FuelFlowmeterAccuracyData[0];
                                if (tData is object)
                                {
                                    if (tData.ReinstallationDateHour_ is object)
                                        thisTestEndDate = tData.ReinstallationDateHour_ ?? thisTestEndDate;
                                }

                                tData = null;
                                var curTestEndDate = BestMeterAccuracyTest.EndDateHourMinute_ ?? default;
                                if (BestMeterAccuracyTest.FuelFlowmeterAccuracyData.Count > 0)
                                    tData = BestMeterAccuracyTest.FuelFlowmeterAccuracyData[0];
                                if (tData is object)
                                {
                                    if (tData.ReinstallationDateHour_ is object)
                                        curTestEndDate = tData.ReinstallationDateHour_ ?? curTestEndDate;
                                }

                                // Ties keep the earlier best; a best ending at hour 100 with
                                // reinstallation at hour 120 beats a new test ending at hour 110.
                                if (thisTestEndDate <= curTestEndDate)
                                    break;

                                BestMeterAccuracyTest = thisTestData;
                                break;
                            }
                        }
                    }
                }
            }

            if (!(meterRATATestList is null))
            {
                foreach (Lantarel.Breeze.JsonQA.TestSummary thisTestData in meterRATATestList)
                {
                    foreach (var thisMonSystemComponentData in MonSys.MonitoringSystemComponentData)
                    {
                        if (Operators.CompareString(thisTestData.ComponentId, thisMonSystemComponentData.ComponentId, false) == 0)
                        {
                            if (BestMeterAccuracyTest is null)
                            {
                                BestMeterAccuracyTest = thisTestData;
                                break;
                            }
                            else
                            {
                                // RATA tests use their own end date, while the current best still
                                // uses its reinstallation hour when it is an accuracy test with
                                // accuracy data.
                                var thisTestEndDate = thisTestData.EndDateHourMinute_ ?? default;
                                var curTestEndDate = BestMeterAccuracyTest.EndDateHourMinute_ ?? default;
                                Lantarel.Breeze.JsonQA.FuelFlowmeterAccuracy tData = null;
                                if (BestMeterAccuracyTest.TestTypeCode == Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERACCURACY && BestMeterAccuracyTest.FuelFlowmeterAccuracyData.Count > 0)
                                    tData = BestMeterAccuracyTest.FuelFlowmeterAccuracyData[0];
                                if (tData is object)
                                {
                                    if (tData.ReinstallationDate is object)
                                        curTestEndDate = tData.ReinstallationDateHour_ ?? curTestEndDate;
                                }

                                // A best accuracy test ending on day 5 with reinstallation on day
                                // 9 keeps its place over a RATA test ending on day 8, but a RATA
                                // test ending on day 10 replaces it.
                                if (thisTestEndDate <= curTestEndDate)
                                    break;

                                BestMeterAccuracyTest = thisTestData;
                                break;
                            }
                        }
                    }
                }
            }

            return BestMeterAccuracyTest;
        }

        /// <summary>
        /// Returns the latest fuel flowmeter PEI test that fits the system's components by date or
        /// lies within 30 days of the accuracy test; informational messages record when none is
        /// found.
        /// </summary>
        private Lantarel.Breeze.JsonQA.TestSummary FindHistoryMeterPEITest(Lantarel.Breeze.JsonMonPlan.MonitoringPlan mp, Lantarel.Breeze.JsonMonPlan.IUnitStackPipe usp, string MID, Lantarel.Breeze.EmissionsMain.InputOptions inputs, Nullable<System.DateTime> dateOfAccuracyTest, Lantarel.Breeze.OfficialData.HistoryDocContainer hdc)
        {
            Lantarel.Breeze.JsonQA.TestSummary returnTestSummary = null;
            System.Collections.Generic.IList<Lantarel.Breeze.JsonQA.TestSummary> PEITestList = null;

            var BestPEITest = returnTestSummary;
            var MonSys = usp.FindMonSystem_(MID);
            if (MonSys == null)
                return returnTestSummary;

            if (hdc != null)
            {
                PEITestList = hdc.QACertDocs.GetTestSummarySortedList(mp.OrisCode, usp.Id_, Lantarel.Breeze.JsonQA.TestTypeCodeType.FUELFLOWMETERPEI, inputs.LastDateTimeInQuarter).Values;
                // An empty or missing list raises an informational message with the ORIS code,
                // pipe ID and quarter end; the loop below then finds nothing.
                if (PEITestList is null || PEITestList.Count == 0)
                {
                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Informational, "BUIQA-0159", "Did not find any fuel flowmeter PEI tests.", "ORIS=" + mp.OrisCode.ToString(), "USPID=" + usp.Id_, "LastDateTimeInQuarter=" + Conversions.ToString(inputs.LastDateTimeInQuarter));
                }
            }

            if (!(PEITestList is null))
            {
                foreach (Lantarel.Breeze.JsonQA.TestSummary thisTestData in PEITestList)
                {
                    foreach (var thisMonSystemComponentData in MonSys.MonitoringSystemComponentData)
                    {
                        // First rule: the test's component is one of the system's and its end lies
                        // within that component's begin and end hours.
                        if (Operators.CompareString(thisTestData.ComponentId, thisMonSystemComponentData.ComponentId, false) == 0 && thisTestData.EndDateHourMinute_ is object && thisTestData.EndDateHourMinute_ >= thisMonSystemComponentData.BeginDateHour_ && thisTestData.EndDateHourMinute_ <= thisMonSystemComponentData.EndDateHour_)
                        {
                            // Use this one
                        }
                        else if (thisTestData.EndDateHourMinute_ is object && thisTestData.EndDateHourMinute_ <= thisMonSystemComponentData.EndDateHour_ && dateOfAccuracyTest is object && Math.Abs(DateAndTime.DateDiff(DateInterval.Day, dateOfAccuracyTest ?? default, thisTestData.EndDateHourMinute_ ?? default, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) <= 30)
                        {
                            // Use this one
                        }
                        else
                        {
                            // Second rule: the test ended no later than the component's end and
                            // within 30 whole days either side of the accuracy test; for an
                            // accuracy test on day 1, a PEI test on day 25 qualifies and one on
                            // day 40 does not. Otherwise the next component is tried.
                            continue;
                        }

                        // A qualifying test replaces the best when it ended later; either way the
                        // component scan for this test stops.
                        if (BestPEITest is null || (thisTestData.EndDateHourMinute_ ?? default) > (BestPEITest.EndDateHourMinute_ ?? default))
                        {
                            BestPEITest = thisTestData;
                            break;
                        }

                        break;
                    }

                    // The message repeats for each test examined while no best test has been found
                    // yet.
                    if (BestPEITest is null)
                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Informational, "BUIQA-0160", "Did not find active component for PEI test date/time. Or, PEI test not within +/- 30 days of accuracy test.", "CID=" + thisTestData.ComponentId, "PEITestEndDateTime=" + Conversions.ToString(thisTestData.EndDateHourMinute_ ?? default), "AccuracyTestDate=" + Conversions.ToString(dateOfAccuracyTest ?? default), "TestNumber=" + thisTestData.TestNumber);
                }
            }

            return BestPEITest;
        }

        // ================================================
        // Toolstrip button event handlers
        // ================================================

        /// <summary>
        /// Toggle between data view and summary view when the button is checked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbData_CheckStateChanged(object sender, System.EventArgs e)
        {
            // Checking switches to the hourly data view of the selected row and locks every
            // control that could change the selection or the baseline; it reads SelectedRows[0],
            // so a row must be selected when Data is checked.
            if (tsbData.CheckState == CheckState.Checked)
            {
                tsbNext.Enabled = false;
                tsbPrevious.Enabled = false;
                tsbEvaluate.Enabled = false;
                tsbCreate.Enabled = false;
                tsbDelete.Enabled = false;
                xgcFFTLBases.Enabled = false;
                tsBaselineOptions.Enabled = false;
                Cursor = Cursors.WaitCursor;
                // The selected row's data becomes mFFTLBaseToCheck before the panels swap, because
                // LoadHourlyDataGrid reads only that field.
                mFFTLBaseToCheck = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;

                pnlFFTLTestSummary.Visible = false;
                pnlFFTLTestData.Visible = true;
                LoadHourlyDataGrid();
                Cursor = Cursors.Default;
            }
            else
            {
                // Unchecking restores the summary panel and re-enables every locked control,
                // Evaluate included.
                pnlFFTLTestData.Visible = false;
                pnlFFTLTestSummary.Visible = true;
                tsBaselineOptions.Enabled = true;
                tsbNext.Enabled = true;
                tsbPrevious.Enabled = true;
                tsbCreate.Enabled = true;
                tsbDelete.Enabled = true;
                xgcFFTLBases.Enabled = true;
                tsbEvaluate.Enabled = true;
            }
        }

        /// <summary>
        /// Toggle between base summary view and evaluation view when the button is pressed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbEvaluate_CheckStateChanged(object sender, System.EventArgs e)
        {
            // Checking first validates the summary editor; on failure the button is unchecked
            // again, which re-enters this handler in its unchecked branch.
            if (tsbEvaluate.CheckState == CheckState.Checked)
            {
                // Clearing mFFTLBaseToCheck first means that, after a failed validation, the
                // re-entered unchecked branch rebuilds the test grid but skips restoring the
                // toolbar, which was never hidden.
                mFFTLBaseToCheck = null;
                if (!FftlBase.ValidateChildren())
                {
                    tsbEvaluate.Checked = false;
                    return;
                }

                tsbNext.Enabled = false;
                tsbPrevious.Enabled = false;
                tsbData.Enabled = false;
                // Navigation, create and delete are hidden and the label changes, since the top
                // grid now lists conflicts rather than baselines.
                ToolStripSeparator4.Visible = false;
                ToolStripSeparator5.Visible = false;
                tsbNext.Visible = false;
                tsbPrevious.Visible = false;
                tsbCreate.Visible = false;
                tsbDelete.Visible = false;
                tslBaselines.Text = "Evaluation";
                // The selected row's data is captured before InitializeFFTLBaseGrid clears the
                // grid for the conflict layout.
                mFFTLBaseToCheck = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseConflict);
                LoadConflictGrid();
            }
            else
            {
                // Unchecking rebuilds the test layout and rows, clears every selection
                // LoadTestGrid made, then reselects the evaluated baseline by comparing each row's
                // Tag to mFFTLBaseToCheck by reference.
                InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest);
                LoadTestGrid();
                while (xgcFFTLBases.SelectedRows.Count > 0)
                {
                    xgcFFTLBases.SelectedRows[0].IsSelected = false;
                }

                if (mFFTLBaseToCheck is object)
                {
                    Xceed.Grid.Row thisRow;
                    bool Abort = false;
                    int i = 0;

                    // Abort ends the search at the first row holding the same object; if none
                    // matches, nothing is selected.
                    while (!Abort && i < xgcFFTLBases.DataRows.Count)
                    {
                        thisRow = xgcFFTLBases.DataRows[i];
                        if (((DataRow)xgcFFTLBases.DataRows[i]).Tag == mFFTLBaseToCheck)
                        {
                            Abort = true;
                            if (thisRow.CanBeSelected)
                                thisRow.IsSelected = true;
                            if (thisRow.CanBeCurrent)
                                xgcFFTLBases.CurrentRow = thisRow;
                            thisRow.BringIntoView();
                        }
                        else
                            i += 1;
                    }

                    // Toolbar items hidden in evaluation mode come back only when a baseline was
                    // being evaluated.
                    tsbNext.Enabled = true;
                    tsbPrevious.Enabled = true;
                    tsbData.Enabled = true;
                    ToolStripSeparator4.Visible = true;
                    ToolStripSeparator5.Visible = true;
                    tsbNext.Visible = true;
                    tsbPrevious.Visible = true;
                    tsbCreate.Visible = true;
                    tsbDelete.Visible = true;
                    tslBaselines.Text = "Fuel Flow-to-Load Baselines";
                }
            }
        }

        /// <summary>
        /// Refreshes the grid after an edit has been completed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FftlBase_DataEdited(object sender, System.EventArgs e)
        {
            // In the test view only the current row's two cells are refreshed from the edited
            // summary; in evaluation mode the conflict list is rebuilt so it reflects the edit.
            if (tsbEvaluate.CheckState != CheckState.Checked)
            {
                if (xgcFFTLBases.CurrentRow is DataRow gridRow && gridRow.Tag is QAUI_FFBase_RowTagData theData && theData.BaseSummary is object)
                {
                    gridRow.Cells[MCONST_XGCFIELD_TESTID].Value = theData.BaseSummary.TestNumber;
                    gridRow.Cells[MCONST_XGCFIELD_MID].Value = theData.BaseSummary.MonitoringSystemId;
                }
            }
            else if (mFFTLBaseToCheck is object)
            {
                // DataRows is cleared here because LoadConflictGrid only clears header rows.
                xgcFFTLBases.DataRows.Clear();
                LoadConflictGrid();
            }
        }

        private void xgcFFTLBases_SelectedRowsChanged(object sender, System.EventArgs e)
        {
            // Ignored in evaluation mode, where the grid holds conflict rows; otherwise the first
            // selected row drives the summary view, the Data and Evaluate buttons and the option
            // toolbar.
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                FftlBase.QATestSummaryData = theData.BaseSummary;
                if (theData is object)
                {
                    tsbEvaluate.Enabled = theData.BaseSummary is object;
                    tsbData.Enabled = theData.Data is object;
                    // SetOptionBar can change the combo selections, whose handlers recalculate the
                    // selected row and call this handler again.
                    SetOptionBar(theData);
                }
                else
                {
                    tsbEvaluate.Enabled = false;
                    tsbData.Enabled = false;
                    SetOptionBar(null);
                }
            }
        }

        private void tsbNext_Click(object sender, System.EventArgs e)
        {
            // Moving is allowed only when the summary editor validates, so an invalid entry keeps
            // the current baseline in view.
            if (xgcFFTLBases.CurrentRow is DataRow gridRow && FftlBase.ValidateChildren())
            {
                int gridIdx = xgcFFTLBases.DataRows.IndexOf(gridRow);
                // At the last row nothing happens; otherwise the current row is deselected and the
                // next one is selected, made current and scrolled into view.
                if (gridIdx < xgcFFTLBases.DataRows.Count - 1)
                {
                    gridRow.IsSelected = false;
                    gridRow = xgcFFTLBases.DataRows[gridIdx + 1];
                    if (gridRow.CanBeSelected)
                        gridRow.IsSelected = true;
                    if (gridRow.CanBeCurrent)
                        xgcFFTLBases.CurrentRow = gridRow;
                    gridRow.BringIntoView();
                }
            }
        }

        private void tsbPrevious_Click(object sender, System.EventArgs e)
        {
            if (xgcFFTLBases.CurrentRow is DataRow gridRow && FftlBase.ValidateChildren())
            {
                int gridIdx = xgcFFTLBases.DataRows.IndexOf(gridRow);
                // At the first row nothing happens; otherwise the previous row takes the
                // selection.
                if (gridIdx > 0)
                {
                    gridRow.IsSelected = false;
                    gridRow = xgcFFTLBases.DataRows[gridIdx - 1];
                    if (gridRow.CanBeSelected)
                        gridRow.IsSelected = true;
                    if (gridRow.CanBeCurrent)
                        xgcFFTLBases.CurrentRow = gridRow;
                    gridRow.BringIntoView();
                }
            }
        }

        private void tsbDelete_Click(object sender, System.EventArgs e)
        {
            // Removes the current row's data object from the lists, then the row itself, so
            // QATests no longer returns its summary.
            if (xgcFFTLBases.CurrentRow is DataRow gridRow)
            {
                int gridIdx = xgcFFTLBases.DataRows.IndexOf(gridRow);
                // Contains then Remove takes one occurrence out of each list that holds the
                // object.
                var chkData = (QAUI_FFBase_RowTagData)gridRow.Tag;

                if (mfbadImportedFFTLBases.Contains(chkData))
                    mfbadImportedFFTLBases.Remove(chkData);
                if (mfbadReportFFTLBases.Contains(chkData))
                    mfbadReportFFTLBases.Remove(chkData);
                if (mfbadCreatedFFTLBases.Contains(chkData))
                    mfbadCreatedFFTLBases.Remove(chkData);

                xgcFFTLBases.DataRows.Remove(gridRow);

                // With no rows left, LoadTestGrid shows the placeholder and disables the
                // per-baseline controls.
                if (xgcFFTLBases.DataRows.Count == 0)
                {
                    LoadTestGrid();
                }
                else if (gridIdx < xgcFFTLBases.DataRows.Count - 1)
                {
                    // The row that moved into the removed index is selected unless the removal was
                    // at or next to the end, where the new last row is selected instead; with 5
                    // rows, deleting index 2 selects the new index 2, and deleting index 3 selects
                    // index 3, the last.
                    gridRow = xgcFFTLBases.DataRows[gridIdx];
                    if (gridRow.CanBeSelected)
                        gridRow.IsSelected = true;
                    if (gridRow.CanBeCurrent)
                        xgcFFTLBases.CurrentRow = gridRow;
                    gridRow.BringIntoView();
                }
                else
                {
                    gridRow = xgcFFTLBases.DataRows[xgcFFTLBases.DataRows.Count - 1];
                    if (gridRow.CanBeSelected)
                        gridRow.IsSelected = true;
                    if (gridRow.CanBeCurrent)
                        xgcFFTLBases.CurrentRow = gridRow;
                    gridRow.BringIntoView();
                }
            }
        }

        /// <summary>
        /// CheckOnClick has already toggled the button when Click fires, so Checked is the new
        /// exclusion setting; the row is recalculated and the selection handler re-run to refresh
        /// the summary view and the count texts.
        /// </summary>
        private void tsbCofire_Click(object sender, System.EventArgs e)
        {
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                theData.ExcludeCoFire = tsbCofire.Checked;
                RecalculateSummary(ref theData);
                xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Same flow as the cofire button, for low-load hours.
        /// </summary>
        private void tsbLowLoad_Click(object sender, System.EventArgs e)
        {
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                theData.ExcludeLowLoad = tsbLowLoad.Checked;
                RecalculateSummary(ref theData);
                xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Same flow as the cofire button, for ramping hours.
        /// </summary>
        private void tsbRamping_Click(object sender, System.EventArgs e)
        {
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                theData.ExcludeRamping = tsbRamping.Checked;
                RecalculateSummary(ref theData);
                xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Only the fuel flow-to-load item sets UseFuelFlow; any other text, which is the heat rate
        /// ratio item, switches the recalculation to the heat rate ratio.
        /// </summary>
        private void tscmbFTLGHR_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
                if (Operators.CompareString(tscmbFTLGHR.Text, MCONST_COMBO_FTL, false) == 0)
                    theData.UseFuelFlow = true;
                else
                    theData.UseFuelFlow = false;
                RecalculateSummary(ref theData);
                xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Reacts to a finish-mode change by showing or hiding the time box, storing the chosen
        /// finish time on the selected row and recalculating.
        /// </summary>
        private void tscmbFinishTime_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            QAUI_FFBase_RowTagData theData;

            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
            }
            else
                return;

            // Adjust the UI for the type/
            if (Operators.CompareString(tscmbFinishTime.Text, MCONST_COMBO_DEFAULTFINISH, false) == 0)
            {
                tstbFinishTime.Visible = false;
                tstbFinishTime.Text = "";
                tsbRefreshFinish.Visible = false;
            }
            else
            {
                // Switching to a specific finish prefills the box with the summary's current end
                // hour, or leaves it blank when there is none.
                if (theData.BaseSummary.EndDateHour_.HasValue)
                    tstbFinishTime.Text = theData.BaseSummary.EndDateHour_.ToString();
                else
                    tstbFinishTime.Text = "";
                tstbFinishTime.Visible = true;
                tsbRefreshFinish.Visible = true;
            }

            // Set the date value as needed depending on the type
            theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;
            // A blank or unparsable box gives a null finish, the same as the default.
            if (Operators.CompareString(tscmbFinishTime.Text, MCONST_COMBO_DEFAULTFINISH, false) == 0)
            {
                theData.FinishTime = null;
            }
            else
            {
                if (DateTime.TryParse(tstbFinishTime.Text, out System.DateTime theNewDate))
                {
                    theData.FinishTime = theNewDate;
                }
                else
                {
                    theData.FinishTime = null;
                }
            }

            RecalculateSummary(ref theData);
            xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
        }

        /// <summary>
        /// Copies every option control into the selected row in one go, then recalculates; pressing
        /// Return in the time box also calls this.
        /// </summary>
        private void tsbRefreshFinish_Click(object sender, System.EventArgs e)
        {
            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var theData = (QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag;

                theData.ExcludeCoFire = tsbCofire.Checked;
                theData.ExcludeRamping = tsbRamping.Checked;
                theData.ExcludeLowLoad = tsbLowLoad.Checked;
                if (Operators.CompareString(tscmbFTLGHR.Text, MCONST_COMBO_FTL, false) == 0)
                    theData.UseFuelFlow = true;
                else
                    theData.UseFuelFlow = false;

                if (Operators.CompareString(tscmbFinishTime.Text, MCONST_COMBO_DEFAULTFINISH, false) == 0)
                {
                    theData.FinishTime = null;
                }
                else
                {
                    if (DateTime.TryParse(tstbFinishTime.Text, out System.DateTime theNewDate))
                    {
                        theData.FinishTime = theNewDate;
                    }
                    else
                    {
                        theData.FinishTime = null;
                    }
                }

                RecalculateSummary(ref theData);
                xgcFFTLBases_SelectedRowsChanged(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Return applies the typed time only when it parses and lies within the begin and end
        /// dates of the first series in the row's hourly data; other keys do nothing.
        /// </summary>
        private void tstbFinishTime_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                if (DateTime.TryParse(tstbFinishTime.Text, out System.DateTime newFinish))
                {
                    var bData = ((QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag).Data.FirstItem;
                    if (newFinish >= bData.BeginDate && newFinish <= bData.EndDate)
                    {
                        tsbRefreshFinish_Click(sender, new System.EventArgs());
                    }
                }
            }
        }

        private void tstbFinishTime_Validated(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Cancelling keeps focus in the box: an unparsable entry is refused unless the default
        /// finish is selected, and a parsed time outside the first series' begin and end dates is
        /// refused with the valid range shown.
        /// </summary>
        private void tstbFinishTime_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!DateTime.TryParse(tstbFinishTime.Text, out DateTime newFinish))
            {
                if (Operators.CompareString(tscmbFinishTime.Text, MCONST_COMBO_DEFAULTFINISH, false) != 0)
                {
                    Interaction.MsgBox(string.Format("{0} is not a valid time entry.", tstbFinishTime.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                    return;
                }
            }

            if (tsbEvaluate.CheckState != CheckState.Checked && xgcFFTLBases.SelectedRows.Count > 0)
            {
                var bData = ((QAUI_FFBase_RowTagData)xgcFFTLBases.SelectedRows[0].Tag).Data.FirstItem;
                if (newFinish < bData.BeginDate || newFinish > bData.EndDate)
                {
                    Interaction.MsgBox(string.Format("Valid time entries must be between {0} and {1}.", bData.BeginDate.ToString(), bData.EndDate.ToString()), MsgBoxStyle.OkOnly);
                    e.Cancel = true;
                }
            }
        }

        // ================================================
        // Properties
        // ================================================
        public System.Collections.Generic.List<Lantarel.Breeze.JsonQA.TestSummary> QATests
        {
            // Collects every non-null summary from the imported, report and created lists in that
            // order, which differs from the grid's report-first order; entries cleared by a failed
            // recalculation are left out.
            get
            {
                // Imported tests
                var testList = new System.Collections.Generic.List<Lantarel.Breeze.JsonQA.TestSummary>();
                foreach (var baseData in mfbadImportedFFTLBases)
                {
                    if (baseData.BaseSummary is object)
                        testList.Add(baseData.BaseSummary);
                }

                foreach (var baseData in mfbadReportFFTLBases)
                {
                    if (baseData.BaseSummary is object)
                        testList.Add(baseData.BaseSummary);
                }

                foreach (var baseData in mfbadCreatedFFTLBases)
                {
                    if (baseData.BaseSummary is object)
                        testList.Add(baseData.BaseSummary);
                }

                return testList;
            }
        }

        // ================================================
        // Miscellaneous Routines
        // ================================================
        private void SetOptionBar(QAUI_FFBase_RowTagData data)
        {
            // The options toolbar is hidden unless the row has hourly data to recalculate from.
            if (data is null || data.Data == null)
                tsBaselineOptions.Visible = false;
            else
            {
                tsBaselineOptions.Visible = true;
                // Setting Checked does not raise Click, so restoring the buttons causes no
                // recalculation; the combo selections below can raise SelectedIndexChanged when
                // they change.
                tsbCofire.Checked = data.ExcludeCoFire;
                tsbRamping.Checked = data.ExcludeRamping;
                tsbLowLoad.Checked = data.ExcludeLowLoad;
                // A stored finish time selects the specific mode and fills the box; with no finish
                // time only the combo selection is set.
                if (data.FinishTime.HasValue)
                {
                    tscmbFinishTime.SelectedItem = MCONST_COMBO_SPECIFICFINISH;
                    tstbFinishTime.Visible = true;
                    tstbFinishTime.Text = data.FinishTime.ToString();
                    tsbRefreshFinish.Visible = true;
                }
                else
                {
                    tscmbFinishTime.SelectedItem = MCONST_COMBO_DEFAULTFINISH;
                }

                // UseFuelFlow picks which ratio item the combo shows.
                if (data.UseFuelFlow)
                    tscmbFTLGHR.SelectedItem = MCONST_COMBO_FTL;
                else
                    tscmbFTLGHR.SelectedItem = MCONST_COMBO_GHR;
                
                // Button texts show the excluded-hour counts from the first fuel flow-to-load
                // baseline entry, so 12 excluded cofiring hours read 12 Cofire; a missing count or
                // entry shows 0.
                Lantarel.Breeze.JsonQA.FuelFlowToLoadBaseline FFTLBaseline = null;
                if (data.BaseSummary is object)
                {
                    if (data.BaseSummary.FuelFlowToLoadBaselineData.Count > 0)
                        FFTLBaseline = data.BaseSummary.FuelFlowToLoadBaselineData[0];
                }

                if (FFTLBaseline is object)
                {
                    if (FFTLBaseline.NumberOfHoursExcludedCofiring.HasValue)
                        tsbCofire.Text = string.Format("{0} Cofire", FFTLBaseline.NumberOfHoursExcludedCofiring.Value);
                    else
                        tsbCofire.Text = "0 Cofire";

                    if (FFTLBaseline.NumberOfHoursExcludedRamping.HasValue)
                        tsbRamping.Text = string.Format("{0} Ramping", FFTLBaseline.NumberOfHoursExcludedRamping.Value);
                    else
                        tsbRamping.Text = "0 Ramping";

                    if (FFTLBaseline.NumberOfHoursExcludedLowRange.HasValue)
                        tsbLowLoad.Text = string.Format("{0} Low Load", FFTLBaseline.NumberOfHoursExcludedLowRange.Value);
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
        /// Rebuilds a baseline's figures from its hourly data and options and writes them into the
        /// first FuelFlowToLoadBaselineData entry of its summary; a null result clears BaseSummary,
        /// which drops the row from the next LoadTestGrid and from QATests.
        /// </summary>
        private void RecalculateSummary(ref QAUI_FFBase_RowTagData fftlData)
        {
            if (fftlData is object)
            {
                // The ratio type follows UseFuelFlow: fuel flow to load when true, heat rate to
                // load when false.
                Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.BaselineRatioType RatioType = Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.BaselineRatioType.FuelFlowToLoad;
                if (!fftlData.UseFuelFlow)
                    RatioType = Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.BaselineRatioType.HeatRateToLoad;


                // The summary comes back as a nullable value whose averages, hours used, end hour
                // and exclusion counts feed every update below.
                var fftlSummary = Lantarel.Breeze.QACertMain.DataPrep_FFTLBaseline.FuelFlowBaselineFromData(fftlData.Data, mMonPlan.OrisCode, fftlData.UnitPipe.Id_, fftlData.FuelSystem.FuelCode, fftlData.ExcludeCoFire, fftlData.ExcludeRamping, fftlData.ExcludeLowLoad, RatioType, fftlData.FinishTime);
                if (fftlSummary is object)
                {

                    // Update Timestamps
                    if (fftlSummary.Value.HoursUsed < 168)
                        fftlData.BaseSummary.EndDateHour_ = null; // We don't have enough hours for the full evaluation period, but will go with what we have
                    else
                    {
                        // With 168 or more hours used, the end hour becomes the summary end and
                        // the minute is cleared; with 150 hours the end is left null instead.
                        fftlData.BaseSummary.EndDateHour_ = fftlSummary.Value.EndDateHour;
                        fftlData.BaseSummary.EndMinute = null;
                    }

                    // Update Laod Data
                    Lantarel.Breeze.JsonMonPlan.MonitoringLoadData monLoad = null;
                    // Load units come from the monitoring load active at the computed end hour, or
                    // at the end date of the first hourly series when there is none; if no load is
                    // found the type stays NONE and falls to the error branches.
                    Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType LoadType = Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.NONE;
                    if (fftlSummary.Value.EndDateHour is object)
                        monLoad = fftlData.UnitPipe.FindMonitorLoad_(fftlSummary.Value.EndDateHour.Value); // Get the monitoring load that was active up until the end of the baseline time period
                    else
                        monLoad = fftlData.UnitPipe.FindMonitorLoad_(fftlData.Data.FirstItem.EndDate); // Get the most recent monitoring load

                    if (monLoad is object)
                        LoadType = monLoad.MaximumLoadUnitsOfMeasureCode;

                    Lantarel.Breeze.JsonQA.FuelFlowToLoadBaseline FFTLBaseline = null;
                    if (fftlData.BaseSummary.FuelFlowToLoadBaselineData.Count > 0)
                        FFTLBaseline = fftlData.BaseSummary.FuelFlowToLoadBaselineData[0];
                    if (FFTLBaseline is object)
                    {
                        #region
                        // Average load is stored in both modes; each mode then fills its own
                        // fields and nulls the other mode's, so only one ratio is reported.
                        FFTLBaseline.AverageLoad = fftlSummary.Value.AverageLoad;
                        if (fftlData.UseFuelFlow)
                        {
                            FFTLBaseline.AverageFuelFlowRate = fftlSummary.Value.AverageFuelFlow;
                            FFTLBaseline.AverageHourlyHeatInputRate = null;
                            FFTLBaseline.GhrUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.GHRUnitsOfMeasureCodeType.NA;
                            FFTLBaseline.BaselineGhr = null;
                            // The ratio is average flow over average load, e.g. 5000 / 250 = 20; a
                            // missing average or a zero load leaves it null rather than dividing
                            // by zero.
                            if (fftlSummary.Value.AverageFuelFlow.HasValue && fftlSummary.Value.AverageLoad.HasValue && fftlSummary.Value.AverageLoad.GetValueOrDefault() != 0m)
                            {
                                FFTLBaseline.BaselineFuelFlowToLoadRatio = fftlSummary.Value.AverageFuelFlow.GetValueOrDefault() / fftlSummary.Value.AverageLoad.GetValueOrDefault();
                            }
                            else
                            {
                                FFTLBaseline.BaselineFuelFlowToLoadRatio = null;
                            }

                            // The units code depends on load units and fuel system type: flow, oil
                            // volume and gas volumetric systems each map to a code, gas volumetric
                            // choosing by the plan's Acid Rain Program flag, and any other system
                            // type raises an error and gets NA.
                            switch (LoadType)
                            {
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.MEGAWATTS:
                                    {
                                        switch (fftlData.FuelSystem.SystemTypeCode)
                                        {
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.FLOW:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KSCFHPER1000SCFHMW;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.OILVOLUME:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHMW;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.GASVOLUMETRIC:
                                                {
                                                    if (mMonPlan.ReportsAcidRainProgram_)
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHMW;
                                                    else
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KLB_HRPER1000SCFHMW;
                                                    break;
                                                }

                                            default:
                                                {
                                                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0035", "Invalid system used in determining fuel flow-to-load baseline, system '" + fftlData.FuelSystem.MonitoringSystemId + "' is a '" + fftlData.FuelSystem.SystemTypeCode.ToString() + "' system and not a fuel system.");
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NA;
                                                    break;
                                                }
                                        }

                                        break;
                                    }
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.POUNDSPERHOUR:
                                    {
                                        switch (fftlData.FuelSystem.SystemTypeCode)
                                        {
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.FLOW:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KSCFHPER1000SCFHKLBPERHOUR;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.OILVOLUME:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHKLBPERHOUR;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.GASVOLUMETRIC:
                                                {
                                                    if (mMonPlan.ReportsAcidRainProgram_)
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHKLBPERHOUR;
                                                    else
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KLB_HRPER1000SCFHKLBPERHOUR;
                                                    break;
                                                }

                                            default:
                                                {
                                                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0036", "Invalid system used in determining fuel flow-to-load baseline, system '" + fftlData.FuelSystem.MonitoringSystemId + "' is a '" + fftlData.FuelSystem.SystemTypeCode.ToString() + "' system and not a fuel system.");
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NA;
                                                    break;
                                                }
                                        }

                                        break;
                                    }
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.MILLIONBTUPERHOUR:
                                    {
                                        switch (fftlData.FuelSystem.SystemTypeCode)
                                        {
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.FLOW:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KSCFHPER1000SCFHMMBTU_HR;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.OILVOLUME:
                                                {
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHMMBTU_HR;
                                                    break;
                                                }
                                            case Lantarel.Breeze.JsonMonPlan.SystemTypeCodeType.GASVOLUMETRIC:
                                                {
                                                    if (mMonPlan.ReportsAcidRainProgram_)
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.BBL1_HRPER1000SCFHMMBTU_HR;
                                                    else
                                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KLB_HRPER1000SCFHMMBTU_HR;
                                                    break;
                                                }

                                            default:
                                                {
                                                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0034", "Invalid system used in determining fuel flow-to-load baseline, system '" + fftlData.FuelSystem.MonitoringSystemId + "' is a '" + fftlData.FuelSystem.SystemTypeCode.ToString() + "' system and not a fuel system.");
                                                    FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NA;
                                                    break;
                                                }
                                        }

                                        break;
                                    }
                                default:
                                    {
                                        // Load units other than megawatts, pounds per hour and
                                        // million Btu per hour, NONE included, raise an error and
                                        // leave the units NA.
                                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BQIUI-0037", string.Format("Unable to determine load units of measurement for USP '{0}'.", fftlData.UnitPipe.Id_));
                                        FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NA;
                                        break;
                                    }
                            }
                        }
                        else
                        {
                            // Heat-rate mode stores average heat input and clears the fuel flow
                            // fields and units.
                            FFTLBaseline.AverageHourlyHeatInputRate = fftlSummary.Value.AverageHeatRate;
                            FFTLBaseline.AverageFuelFlowRate = null;
                            FFTLBaseline.FuelFlowToLoadUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NA;
                            FFTLBaseline.BaselineFuelFlowToLoadRatio = null;
                            if (fftlSummary.Value.AverageHeatRate.HasValue && fftlSummary.Value.AverageLoad.HasValue && fftlSummary.Value.AverageLoad.GetValueOrDefault() != 0m)
                            {
                                // GHR is average heat rate times 1000 over average load, truncated
                                // to int: 2500.7 * 1000 / 250 = 10002.8 gives 10002.
                                FFTLBaseline.BaselineGhr = (int)(fftlSummary.Value.AverageHeatRate.Value * 1000m / fftlSummary.Value.AverageLoad.Value);
                            }
                            else
                            {
                                FFTLBaseline.BaselineGhr = null;
                            }

                            // GHR units follow only the load units, not the system type.
                            switch (LoadType)
                            {
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.MEGAWATTS:
                                    {
                                        FFTLBaseline.GhrUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.GHRUnitsOfMeasureCodeType.KBTUPERKWH;
                                        break;
                                    }
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.POUNDSPERHOUR:
                                    {
                                        FFTLBaseline.GhrUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.GHRUnitsOfMeasureCodeType.KBTUPERKLBSTEAM;
                                        break;
                                    }
                                case Lantarel.Breeze.JsonMonPlan.MaximumLoadUnitsOfMeasureCodeType.MILLIONBTUPERHOUR:
                                    {
                                        FFTLBaseline.GhrUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.GHRUnitsOfMeasureCodeType.BTUPERBTU;
                                        break;
                                    }

                                default:
                                    {
                                        Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BQIUI-0038", string.Format("Unable to determine load units of measurement for USP '{0}'.", fftlData.UnitPipe.Id_));
                                        FFTLBaseline.GhrUnitsOfMeasureCode = Lantarel.Breeze.JsonQA.GHRUnitsOfMeasureCodeType.NA;
                                        break;
                                    }
                            }
                        }

                        #endregion

                        #region
                        // Exclusion counts are stored only from 1 to 9999; zero becomes null, and
                        // 10000 or more becomes null with a logged message and a message box.
                        if (fftlSummary.Value.CoFireExclusionCount > 0 && fftlSummary.Value.CoFireExclusionCount < 10000)
                            FFTLBaseline.NumberOfHoursExcludedCofiring = fftlSummary.Value.CoFireExclusionCount;
                        else
                        {
                            FFTLBaseline.NumberOfHoursExcludedCofiring = null;
                            if (fftlSummary.Value.CoFireExclusionCount >= 10000)
                            {
                                string sMessage = string.Format("CoFiring exclusion count of {0} exceeds schema specifications.", fftlSummary.Value.CoFireExclusionCount);
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Critical, "BQIUI-0073", sMessage);
                                Interaction.MsgBox(sMessage, MsgBoxStyle.Exclamation, "breez75");
                            }
                        }

                        if (fftlSummary.Value.RampingExclusionCount > 0 && fftlSummary.Value.RampingExclusionCount < 10000)
                            FFTLBaseline.NumberOfHoursExcludedRamping = fftlSummary.Value.RampingExclusionCount;
                        else
                        {
                            FFTLBaseline.NumberOfHoursExcludedRamping = null;
                            if (fftlSummary.Value.RampingExclusionCount >= 10000)
                            {
                                string sMessage = string.Format("Ramping exclusion count of {0} exceeds schema specifications.", fftlSummary.Value.RampingExclusionCount);
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BQIUI-0074", sMessage);
                                Interaction.MsgBox(sMessage, MsgBoxStyle.Exclamation, "breez75");
                            }
                        }

                        if (fftlSummary.Value.LowLoadExclusionCount > 0 && fftlSummary.Value.LowLoadExclusionCount < 10000)
                            FFTLBaseline.NumberOfHoursExcludedLowRange = fftlSummary.Value.LowLoadExclusionCount;
                        else
                        {
                            FFTLBaseline.NumberOfHoursExcludedLowRange = null;
                            if (fftlSummary.Value.LowLoadExclusionCount >= 10000)
                            {
                                string sMessage = string.Format("Low load exclusion count of {0} exceeds schema specifications.", fftlSummary.Value.LowLoadExclusionCount);
                                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BQIUI-0075", sMessage);
                                Interaction.MsgBox(sMessage, MsgBoxStyle.Exclamation, "breez75");
                            }
                        }
                        #endregion
                    }
                }
                else
                {
                    // The row keeps its data and options but loses its summary, and a critical
                    // message is raised.
                    fftlData.BaseSummary = null;
                    Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Critical, "BUIQA-0039", "Unable to recalculate Fuel Flow-to-Load baseline results.");
                }
            }
            else
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BQIQA-0040", "Cannot recalculate Fuel Flow-to-Load baseline without data.");
        }
    }
}
