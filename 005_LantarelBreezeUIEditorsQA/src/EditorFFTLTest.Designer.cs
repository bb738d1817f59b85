#pragma warning disable IDE1006 // Naming Styles

namespace Lantarel.Breeze.UI.Editors.QA
{
    public partial class EditorFFTLTest : global::System.Windows.Forms.UserControl
    {
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is not null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        internal global::System.Windows.Forms.SplitContainer SplitContainer1;
        internal global::System.Windows.Forms.Panel pnlSplitTop;
        internal global::System.Windows.Forms.Panel pnlFFTLTopData;
        internal global::Xceed.Grid.GridControl xgcFFTLChecks;
        internal global::Xceed.Grid.DataRow dataRowTemplate2;
        internal global::Xceed.Grid.ColumnManagerRow ColumnManagerRow2;
        internal global::System.Windows.Forms.ToolStrip tsSummary;
        internal global::System.Windows.Forms.ToolStripLabel tslFFTLChecks;
        internal global::System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal global::System.Windows.Forms.ToolStripButton tsbCreate;
        internal global::System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal global::System.Windows.Forms.ToolStripButton tsbNext;
        internal global::System.Windows.Forms.ToolStripButton tsbPrevious;
        internal global::System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal global::System.Windows.Forms.ToolStripProgressBar tspbChecksProgress;
        internal global::System.Windows.Forms.ToolStripButton tsbChecksCancel;
        internal global::System.Windows.Forms.Panel pnlSplitBottom;
        internal global::System.Windows.Forms.Panel pnlFFTLTestData;
        internal global::Xceed.Grid.GridControl xgcFFTLHourlyData;
        internal global::Xceed.Grid.DataRow dataRowTemplate3;
        internal global::Xceed.Grid.ColumnManagerRow ColumnManagerRow3;
        internal global::System.Windows.Forms.Panel pnlFFTLTestSummary;
        internal global::System.Windows.Forms.ToolStrip tsChecks;
        internal global::System.Windows.Forms.ToolStripLabel tslTestSummary;
        internal global::System.Windows.Forms.ToolStripSeparator tssChecksExclusions;
        internal global::System.Windows.Forms.ToolStripButton tsbEvaluate;
        internal global::System.Windows.Forms.ToolStripSeparator tssChecksData;
        internal global::System.Windows.Forms.ToolStripButton tsbData;
        internal global::System.Windows.Forms.ToolStripSeparator tssChecksLabel;
        internal global::System.Windows.Forms.ToolStripProgressBar tspbSummaryProgress;
        internal global::System.Windows.Forms.ToolStripButton tsbSummaryCancel;
        internal FFTLTest FftlCheck;
        internal global::System.Windows.Forms.ToolStripButton tsbCofire;
        internal global::System.Windows.Forms.ToolStripButton tsbRamping;
        internal global::System.Windows.Forms.ToolStripButton tsbLowLoad;
        internal global::System.Windows.Forms.ToolStripSeparator tssChecksEvaluate;
        internal global::System.Windows.Forms.ToolStripButton tsbDelete;
        internal global::System.Windows.Forms.Panel pnlFFTLBaseline;
        internal FFTLBaseline FftlBase;
        internal global::System.Windows.Forms.ToolStripButton tsbBaseline;
        internal global::System.Windows.Forms.ToolStripSeparator tssChecksBaseline;
        //Required by the Windows Form Designer
        private global::System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.
        //Do not modify it using the code editor.
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(EditorFFTLTest));
            SplitContainer1 = new global::System.Windows.Forms.SplitContainer();
            pnlSplitTop = new global::System.Windows.Forms.Panel();
            pnlFFTLTopData = new global::System.Windows.Forms.Panel();
            xgcFFTLChecks = new global::Xceed.Grid.GridControl();
            xgcFFTLChecks.SelectedRowsChanged += new global::System.EventHandler(xgcFFTLChecks_SelectedRowsChanged);
            dataRowTemplate2 = new global::Xceed.Grid.DataRow();
            ColumnManagerRow2 = new global::Xceed.Grid.ColumnManagerRow();
            tsSummary = new global::System.Windows.Forms.ToolStrip();
            tslFFTLChecks = new global::System.Windows.Forms.ToolStripLabel();
            ToolStripSeparator1 = new global::System.Windows.Forms.ToolStripSeparator();
            tsbCreate = new global::System.Windows.Forms.ToolStripButton();
            tsbCreate.Click += new global::System.EventHandler(tsbCreate_Click);
            tsbDelete = new global::System.Windows.Forms.ToolStripButton();
            tsbDelete.Click += new global::System.EventHandler(tsbDelete_Click);
            ToolStripSeparator2 = new global::System.Windows.Forms.ToolStripSeparator();
            tsbNext = new global::System.Windows.Forms.ToolStripButton();
            tsbNext.Click += new global::System.EventHandler(tsbNext_Click);
            tsbPrevious = new global::System.Windows.Forms.ToolStripButton();
            tsbPrevious.Click += new global::System.EventHandler(tsbPrevious_Click);
            ToolStripSeparator3 = new global::System.Windows.Forms.ToolStripSeparator();
            tspbChecksProgress = new global::System.Windows.Forms.ToolStripProgressBar();
            tsbChecksCancel = new global::System.Windows.Forms.ToolStripButton();
            pnlSplitBottom = new global::System.Windows.Forms.Panel();
            pnlFFTLBaseline = new global::System.Windows.Forms.Panel();
            pnlFFTLTestData = new global::System.Windows.Forms.Panel();
            xgcFFTLHourlyData = new global::Xceed.Grid.GridControl();
            dataRowTemplate3 = new global::Xceed.Grid.DataRow();
            ColumnManagerRow3 = new global::Xceed.Grid.ColumnManagerRow();
            pnlFFTLTestSummary = new global::System.Windows.Forms.Panel();
            tsChecks = new global::System.Windows.Forms.ToolStrip();
            tslTestSummary = new global::System.Windows.Forms.ToolStripLabel();
            tssChecksLabel = new global::System.Windows.Forms.ToolStripSeparator();
            tsbCofire = new global::System.Windows.Forms.ToolStripButton();
            tsbCofire.Click += new global::System.EventHandler(tsbCofire_Click);
            tsbRamping = new global::System.Windows.Forms.ToolStripButton();
            tsbRamping.Click += new global::System.EventHandler(tsbRamping_Click);
            tsbLowLoad = new global::System.Windows.Forms.ToolStripButton();
            tsbLowLoad.Click += new global::System.EventHandler(tsbLowLoad_Click);
            tssChecksExclusions = new global::System.Windows.Forms.ToolStripSeparator();
            tsbEvaluate = new global::System.Windows.Forms.ToolStripButton();
            tsbEvaluate.CheckStateChanged += new global::System.EventHandler(tsbEvaluate_CheckStateChanged);
            tssChecksEvaluate = new global::System.Windows.Forms.ToolStripSeparator();
            tsbData = new global::System.Windows.Forms.ToolStripButton();
            tsbData.CheckStateChanged += new global::System.EventHandler(tsbData_CheckStateChanged);
            tssChecksData = new global::System.Windows.Forms.ToolStripSeparator();
            tsbBaseline = new global::System.Windows.Forms.ToolStripButton();
            tsbBaseline.CheckStateChanged += new global::System.EventHandler(tsbBaseline_CheckStateChanged);
            tssChecksBaseline = new global::System.Windows.Forms.ToolStripSeparator();
            tsbSummaryCancel = new global::System.Windows.Forms.ToolStripButton();
            tspbSummaryProgress = new global::System.Windows.Forms.ToolStripProgressBar();
            FftlBase = new FFTLBaseline();
            FftlCheck = new FFTLTest();
            FftlCheck.DataEdited += new IQATestDataView.DataEditedEventHandler(FftlCheck_DataEdited);
            SplitContainer1.Panel1.SuspendLayout();
            SplitContainer1.Panel2.SuspendLayout();
            SplitContainer1.SuspendLayout();
            pnlSplitTop.SuspendLayout();
            pnlFFTLTopData.SuspendLayout();
            ((global::System.ComponentModel.ISupportInitialize)xgcFFTLChecks).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)dataRowTemplate2).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)ColumnManagerRow2).BeginInit();
            tsSummary.SuspendLayout();
            pnlSplitBottom.SuspendLayout();
            pnlFFTLBaseline.SuspendLayout();
            pnlFFTLTestData.SuspendLayout();
            ((global::System.ComponentModel.ISupportInitialize)xgcFFTLHourlyData).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)dataRowTemplate3).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)ColumnManagerRow3).BeginInit();
            pnlFFTLTestSummary.SuspendLayout();
            tsChecks.SuspendLayout();
            SuspendLayout();
            // 
            // SplitContainer1
            // 
            SplitContainer1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            SplitContainer1.Location = new global::System.Drawing.Point(0, 0);
            SplitContainer1.Name = "SplitContainer1";
            SplitContainer1.Orientation = global::System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            SplitContainer1.Panel1.AutoScroll = true;
            SplitContainer1.Panel1.Controls.Add(pnlSplitTop);
            // 
            // SplitContainer1.Panel2
            // 
            SplitContainer1.Panel2.Controls.Add(pnlSplitBottom);
            SplitContainer1.Size = new global::System.Drawing.Size(607, 392);
            SplitContainer1.SplitterDistance = 94;
            SplitContainer1.TabIndex = 1;
            // 
            // pnlSplitTop
            // 
            pnlSplitTop.Controls.Add(pnlFFTLTopData);
            pnlSplitTop.Controls.Add(tsSummary);
            pnlSplitTop.Dock = global::System.Windows.Forms.DockStyle.Fill;
            pnlSplitTop.Location = new global::System.Drawing.Point(0, 0);
            pnlSplitTop.Margin = new global::System.Windows.Forms.Padding(0);
            pnlSplitTop.Name = "pnlSplitTop";
            pnlSplitTop.Size = new global::System.Drawing.Size(607, 94);
            pnlSplitTop.TabIndex = 0;
            // 
            // pnlFFTLTopData
            // 
            pnlFFTLTopData.Controls.Add(xgcFFTLChecks);
            pnlFFTLTopData.Location = new global::System.Drawing.Point(37, 36);
            pnlFFTLTopData.Margin = new global::System.Windows.Forms.Padding(0);
            pnlFFTLTopData.Name = "pnlFFTLTopData";
            pnlFFTLTopData.Size = new global::System.Drawing.Size(321, 94);
            pnlFFTLTopData.TabIndex = 1;
            // 
            // xgcFFTLChecks
            // 
            xgcFFTLChecks.DataRowTemplate = dataRowTemplate2;
            xgcFFTLChecks.Dock = global::System.Windows.Forms.DockStyle.Fill;
            xgcFFTLChecks.FixedHeaderRows.Add(ColumnManagerRow2);
            xgcFFTLChecks.Location = new global::System.Drawing.Point(0, 0);
            xgcFFTLChecks.Name = "xgcFFTLChecks";
            xgcFFTLChecks.Size = new global::System.Drawing.Size(321, 94);
            xgcFFTLChecks.TabIndex = 0;
            // 
            // tsSummary
            // 
            tsSummary.GripStyle = global::System.Windows.Forms.ToolStripGripStyle.Hidden;
            tsSummary.Items.AddRange(new global::System.Windows.Forms.ToolStripItem[] { tslFFTLChecks, ToolStripSeparator1, tsbCreate, tsbDelete, ToolStripSeparator2, tsbNext, tsbPrevious, ToolStripSeparator3, tspbChecksProgress, tsbChecksCancel });
            tsSummary.Location = new global::System.Drawing.Point(0, 0);
            tsSummary.Name = "tsSummary";
            tsSummary.Size = new global::System.Drawing.Size(607, 25);
            tsSummary.TabIndex = 0;
            tsSummary.Text = "ToolStrip2";
            // 
            // tslFFTLChecks
            // 
            tslFFTLChecks.Font = new global::System.Drawing.Font("Tahoma", 9.75f, global::System.Drawing.FontStyle.Bold);
            tslFFTLChecks.Name = "tslFFTLChecks";
            tslFFTLChecks.Size = new global::System.Drawing.Size(171, 22);
            tslFFTLChecks.Text = "Fuel Flow-to-Load Tests";
            // 
            // ToolStripSeparator1
            // 
            ToolStripSeparator1.Name = "ToolStripSeparator1";
            ToolStripSeparator1.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbCreate
            // 
            tsbCreate.Image = (global::System.Drawing.Image)resources.GetObject("tsbCreate.Image");
            tsbCreate.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbCreate.Name = "tsbCreate";
            tsbCreate.Size = new global::System.Drawing.Size(173, 22);
            tsbCreate.Text = "Create Fuel Flow-to-Load Test";
            // 
            // tsbDelete
            // 
            tsbDelete.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbDelete.Image = (global::System.Drawing.Image)resources.GetObject("tsbDelete.Image");
            tsbDelete.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbDelete.Name = "tsbDelete";
            tsbDelete.Size = new global::System.Drawing.Size(23, 22);
            tsbDelete.ToolTipText = "Delete Test";
            // 
            // ToolStripSeparator2
            // 
            ToolStripSeparator2.Name = "ToolStripSeparator2";
            ToolStripSeparator2.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbNext
            // 
            tsbNext.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbNext.Image = (global::System.Drawing.Image)resources.GetObject("tsbNext.Image");
            tsbNext.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbNext.Name = "tsbNext";
            tsbNext.Size = new global::System.Drawing.Size(23, 22);
            tsbNext.Text = "ToolStripButton1";
            tsbNext.ToolTipText = "Next Fuel Flow-to-Load Test";
            // 
            // tsbPrevious
            // 
            tsbPrevious.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbPrevious.Image = (global::System.Drawing.Image)resources.GetObject("tsbPrevious.Image");
            tsbPrevious.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbPrevious.Name = "tsbPrevious";
            tsbPrevious.Size = new global::System.Drawing.Size(23, 22);
            tsbPrevious.Text = "ToolStripButton2";
            tsbPrevious.ToolTipText = "Previous Fuel Flow-to-Load Test";
            // 
            // ToolStripSeparator3
            // 
            ToolStripSeparator3.Name = "ToolStripSeparator3";
            ToolStripSeparator3.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tspbChecksProgress
            // 
            tspbChecksProgress.Alignment = global::System.Windows.Forms.ToolStripItemAlignment.Right;
            tspbChecksProgress.Name = "tspbChecksProgress";
            tspbChecksProgress.Size = new global::System.Drawing.Size(100, 22);
            // 
            // tsbChecksCancel
            // 
            tsbChecksCancel.Alignment = global::System.Windows.Forms.ToolStripItemAlignment.Right;
            tsbChecksCancel.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbChecksCancel.Image = (global::System.Drawing.Image)resources.GetObject("tsbChecksCancel.Image");
            tsbChecksCancel.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbChecksCancel.Name = "tsbChecksCancel";
            tsbChecksCancel.Size = new global::System.Drawing.Size(43, 22);
            tsbChecksCancel.Text = "Cancel";
            // 
            // pnlSplitBottom
            // 
            pnlSplitBottom.Controls.Add(pnlFFTLBaseline);
            pnlSplitBottom.Controls.Add(pnlFFTLTestData);
            pnlSplitBottom.Controls.Add(pnlFFTLTestSummary);
            pnlSplitBottom.Controls.Add(tsChecks);
            pnlSplitBottom.Dock = global::System.Windows.Forms.DockStyle.Fill;
            pnlSplitBottom.Location = new global::System.Drawing.Point(0, 0);
            pnlSplitBottom.Margin = new global::System.Windows.Forms.Padding(0);
            pnlSplitBottom.Name = "pnlSplitBottom";
            pnlSplitBottom.Size = new global::System.Drawing.Size(607, 294);
            pnlSplitBottom.TabIndex = 0;
            // 
            // pnlFFTLBaseline
            // 
            pnlFFTLBaseline.AutoScroll = true;
            pnlFFTLBaseline.AutoScrollMinSize = new global::System.Drawing.Size(458, 303);
            pnlFFTLBaseline.Controls.Add(FftlBase);
            pnlFFTLBaseline.Location = new global::System.Drawing.Point(339, 37);
            pnlFFTLBaseline.Margin = new global::System.Windows.Forms.Padding(0);
            pnlFFTLBaseline.Name = "pnlFFTLBaseline";
            pnlFFTLBaseline.Size = new global::System.Drawing.Size(234, 159);
            pnlFFTLBaseline.TabIndex = 7;
            // 
            // pnlFFTLTestData
            // 
            pnlFFTLTestData.Controls.Add(xgcFFTLHourlyData);
            pnlFFTLTestData.Location = new global::System.Drawing.Point(50, 190);
            pnlFFTLTestData.Name = "pnlFFTLTestData";
            pnlFFTLTestData.Size = new global::System.Drawing.Size(193, 104);
            pnlFFTLTestData.TabIndex = 6;
            // 
            // xgcFFTLHourlyData
            // 
            xgcFFTLHourlyData.DataRowTemplate = dataRowTemplate3;
            xgcFFTLHourlyData.Dock = global::System.Windows.Forms.DockStyle.Fill;
            xgcFFTLHourlyData.FixedHeaderRows.Add(ColumnManagerRow3);
            xgcFFTLHourlyData.Location = new global::System.Drawing.Point(0, 0);
            xgcFFTLHourlyData.Name = "xgcFFTLHourlyData";
            xgcFFTLHourlyData.Size = new global::System.Drawing.Size(193, 104);
            xgcFFTLHourlyData.TabIndex = 5;
            // 
            // pnlFFTLTestSummary
            // 
            pnlFFTLTestSummary.AutoScroll = true;
            pnlFFTLTestSummary.AutoScrollMinSize = new global::System.Drawing.Size(458, 303);
            pnlFFTLTestSummary.Controls.Add(FftlCheck);
            pnlFFTLTestSummary.Location = new global::System.Drawing.Point(17, 34);
            pnlFFTLTestSummary.Margin = new global::System.Windows.Forms.Padding(0);
            pnlFFTLTestSummary.Name = "pnlFFTLTestSummary";
            pnlFFTLTestSummary.Size = new global::System.Drawing.Size(302, 162);
            pnlFFTLTestSummary.TabIndex = 5;
            // 
            // tsChecks
            // 
            tsChecks.GripStyle = global::System.Windows.Forms.ToolStripGripStyle.Hidden;
            tsChecks.Items.AddRange(new global::System.Windows.Forms.ToolStripItem[] { tslTestSummary, tssChecksLabel, tsbCofire, tsbRamping, tsbLowLoad, tssChecksExclusions, tsbEvaluate, tssChecksEvaluate, tsbData, tssChecksData, tsbBaseline, tssChecksBaseline, tsbSummaryCancel, tspbSummaryProgress });
            tsChecks.Location = new global::System.Drawing.Point(0, 0);
            tsChecks.Name = "tsChecks";
            tsChecks.Size = new global::System.Drawing.Size(607, 25);
            tsChecks.TabIndex = 0;
            tsChecks.Text = "Create Summary";
            // 
            // tslTestSummary
            // 
            tslTestSummary.Font = new global::System.Drawing.Font("Tahoma", 9.75f, global::System.Drawing.FontStyle.Bold);
            tslTestSummary.Name = "tslTestSummary";
            tslTestSummary.Padding = new global::System.Windows.Forms.Padding(0, 0, 37, 0);
            tslTestSummary.Size = new global::System.Drawing.Size(172, 22);
            tslTestSummary.Text = "Test Summary Data";
            tslTestSummary.TextAlign = global::System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tssChecksLabel
            // 
            tssChecksLabel.Name = "tssChecksLabel";
            tssChecksLabel.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbCofire
            // 
            tsbCofire.CheckOnClick = true;
            tsbCofire.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbCofire.Image = (global::System.Drawing.Image)resources.GetObject("tsbCofire.Image");
            tsbCofire.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbCofire.Name = "tsbCofire";
            tsbCofire.Size = new global::System.Drawing.Size(40, 22);
            tsbCofire.Text = "Cofire";
            // 
            // tsbRamping
            // 
            tsbRamping.CheckOnClick = true;
            tsbRamping.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbRamping.Image = (global::System.Drawing.Image)resources.GetObject("tsbRamping.Image");
            tsbRamping.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbRamping.Name = "tsbRamping";
            tsbRamping.Size = new global::System.Drawing.Size(52, 22);
            tsbRamping.Text = "Ramping";
            // 
            // tsbLowLoad
            // 
            tsbLowLoad.CheckOnClick = true;
            tsbLowLoad.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbLowLoad.Image = (global::System.Drawing.Image)resources.GetObject("tsbLowLoad.Image");
            tsbLowLoad.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbLowLoad.Name = "tsbLowLoad";
            tsbLowLoad.Size = new global::System.Drawing.Size(56, 22);
            tsbLowLoad.Text = "Low Load";
            // 
            // tssChecksExclusions
            // 
            tssChecksExclusions.Name = "tssChecksExclusions";
            tssChecksExclusions.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbEvaluate
            // 
            tsbEvaluate.CheckOnClick = true;
            tsbEvaluate.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbEvaluate.Image = (global::System.Drawing.Image)resources.GetObject("tsbEvaluate.Image");
            tsbEvaluate.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbEvaluate.Name = "tsbEvaluate";
            tsbEvaluate.Size = new global::System.Drawing.Size(53, 22);
            tsbEvaluate.Text = "Evaluate";
            // 
            // tssChecksEvaluate
            // 
            tssChecksEvaluate.Name = "tssChecksEvaluate";
            tssChecksEvaluate.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbData
            // 
            tsbData.CheckOnClick = true;
            tsbData.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbData.Image = (global::System.Drawing.Image)resources.GetObject("tsbData.Image");
            tsbData.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbData.Name = "tsbData";
            tsbData.Size = new global::System.Drawing.Size(34, 22);
            tsbData.Text = "Data";
            // 
            // tssChecksData
            // 
            tssChecksData.Name = "tssChecksData";
            tssChecksData.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbBaseline
            // 
            tsbBaseline.CheckOnClick = true;
            tsbBaseline.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbBaseline.Image = (global::System.Drawing.Image)resources.GetObject("tsbBaseline.Image");
            tsbBaseline.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbBaseline.Name = "tsbBaseline";
            tsbBaseline.Size = new global::System.Drawing.Size(50, 22);
            tsbBaseline.Text = "Baseline";
            tsbBaseline.ToolTipText = "Baseline";
            // 
            // tssChecksBaseline
            // 
            tssChecksBaseline.Name = "tssChecksBaseline";
            tssChecksBaseline.Size = new global::System.Drawing.Size(6, 25);
            // 
            // tsbSummaryCancel
            // 
            tsbSummaryCancel.Alignment = global::System.Windows.Forms.ToolStripItemAlignment.Right;
            tsbSummaryCancel.DisplayStyle = global::System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            tsbSummaryCancel.Image = (global::System.Drawing.Image)resources.GetObject("tsbSummaryCancel.Image");
            tsbSummaryCancel.ImageTransparentColor = global::System.Drawing.Color.Magenta;
            tsbSummaryCancel.Name = "tsbSummaryCancel";
            tsbSummaryCancel.Size = new global::System.Drawing.Size(43, 22);
            tsbSummaryCancel.Text = "Cancel";
            // 
            // tspbSummaryProgress
            // 
            tspbSummaryProgress.Alignment = global::System.Windows.Forms.ToolStripItemAlignment.Right;
            tspbSummaryProgress.Name = "tspbSummaryProgress";
            tspbSummaryProgress.Size = new global::System.Drawing.Size(100, 22);
            // 
            // FftlBase
            // 
            FftlBase.Location = new global::System.Drawing.Point(3, 3);
            FftlBase.MonitorPlan = null;
            FftlBase.Name = "FftlBase";
            FftlBase.QATestSummaryData = null;
            FftlBase.ReadOnly = true;
            FftlBase.Size = new global::System.Drawing.Size(446, 393);
            FftlBase.TabIndex = 0;
            // 
            // FftlCheck
            // 
            FftlCheck.Location = new global::System.Drawing.Point(3, 3);
            FftlCheck.MonitorPlan = null;
            FftlCheck.Name = "FftlCheck";
            FftlCheck.QATestSummaryData = null;
            FftlCheck.ReadOnly = false;
            FftlCheck.Size = new global::System.Drawing.Size(446, 329);
            FftlCheck.TabIndex = 0;
            // 
            // EditorFFTLCheck
            // 
            AutoScaleDimensions = new global::System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(SplitContainer1);
            Name = "EditorFFTLCheck";
            Size = new global::System.Drawing.Size(607, 392);
            SplitContainer1.Panel1.ResumeLayout(false);
            SplitContainer1.Panel2.ResumeLayout(false);
            SplitContainer1.ResumeLayout(false);
            pnlSplitTop.ResumeLayout(false);
            pnlSplitTop.PerformLayout();
            pnlFFTLTopData.ResumeLayout(false);
            ((global::System.ComponentModel.ISupportInitialize)xgcFFTLChecks).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)dataRowTemplate2).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)ColumnManagerRow2).EndInit();
            tsSummary.ResumeLayout(false);
            tsSummary.PerformLayout();
            pnlSplitBottom.ResumeLayout(false);
            pnlSplitBottom.PerformLayout();
            pnlFFTLBaseline.ResumeLayout(false);
            pnlFFTLTestData.ResumeLayout(false);
            ((global::System.ComponentModel.ISupportInitialize)xgcFFTLHourlyData).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)dataRowTemplate3).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)ColumnManagerRow3).EndInit();
            pnlFFTLTestSummary.ResumeLayout(false);
            tsChecks.ResumeLayout(false);
            tsChecks.PerformLayout();
            ResumeLayout(false);
        }
    }
}
