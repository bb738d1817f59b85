using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Editors;
using Xceed.Grid;

namespace Lantarel.Breeze.UI.Editors.QA
{
    [DesignerGenerated()]
    public partial class EditorFFTLBaseline : System.Windows.Forms.UserControl, IQATestEditor
    {
        // UserControl overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(EditorFFTLBaseline));
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.pnlSplitTop = new System.Windows.Forms.Panel();
            this.pnlFFTLTopData = new System.Windows.Forms.Panel();
            this.xgcFFTLBases = new Xceed.Grid.GridControl();
            this.xgcFFTLBases.SelectedRowsChanged += new System.EventHandler(xgcFFTLBases_SelectedRowsChanged);
            this.dataRowTemplate1 = new Xceed.Grid.DataRow();
            this.ColumnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            this.tsBaselines = new System.Windows.Forms.ToolStrip();
            this.tslBaselines = new System.Windows.Forms.ToolStripLabel();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCreate = new System.Windows.Forms.ToolStripButton();
            this.tsbCreate.Click += new System.EventHandler(tsbCreate_Click);
            this.tsbDelete = new System.Windows.Forms.ToolStripButton();
            this.tsbDelete.Click += new System.EventHandler(tsbDelete_Click);
            this.ToolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbNext = new System.Windows.Forms.ToolStripButton();
            this.tsbNext.Click += new System.EventHandler(tsbNext_Click);
            this.tsbPrevious = new System.Windows.Forms.ToolStripButton();
            this.tsbPrevious.Click += new System.EventHandler(tsbPrevious_Click);
            this.ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.tspbBaselinesProgress = new System.Windows.Forms.ToolStripProgressBar();
            this.tsbBaselinesCancel = new System.Windows.Forms.ToolStripButton();
            this.pnlSplitBottom = new System.Windows.Forms.Panel();
            this.pnlSplitBottomWToolStrip = new System.Windows.Forms.Panel();
            this.pnlFFTLTestData = new System.Windows.Forms.Panel();
            this.xgcFFTLHourlyData = new Xceed.Grid.GridControl();
            this.dataRowTemplate2 = new Xceed.Grid.DataRow();
            this.ColumnManagerRow2 = new Xceed.Grid.ColumnManagerRow();
            this.pnlFFTLTestSummary = new System.Windows.Forms.Panel();
            this.FftlBase = new FFTLBaseline();
            this.FftlBase.DataEdited += new IQATestDataView.DataEditedEventHandler(FftlBase_DataEdited);
            this.tsBaselineOptions = new System.Windows.Forms.ToolStrip();
            this.tscmbFinishTime = new System.Windows.Forms.ToolStripComboBox();
            this.tscmbFinishTime.SelectedIndexChanged += new System.EventHandler(tscmbFinishTime_SelectedIndexChanged);
            this.tstbFinishTime = new System.Windows.Forms.ToolStripTextBox();
            this.tstbFinishTime.KeyUp += new System.Windows.Forms.KeyEventHandler(tstbFinishTime_KeyUp);
            this.tstbFinishTime.Validated += new EventHandler(tstbFinishTime_Validated);
            this.tstbFinishTime.Validating += new System.ComponentModel.CancelEventHandler(tstbFinishTime_Validating);
            this.tsbRefreshFinish = new System.Windows.Forms.ToolStripButton();
            this.tsbRefreshFinish.Click += new System.EventHandler(tsbRefreshFinish_Click);
            this.ToolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCofire = new System.Windows.Forms.ToolStripButton();
            this.tsbCofire.Click += new System.EventHandler(tsbCofire_Click);
            this.tsbRamping = new System.Windows.Forms.ToolStripButton();
            this.tsbRamping.Click += new System.EventHandler(tsbRamping_Click);
            this.tsbLowLoad = new System.Windows.Forms.ToolStripButton();
            this.tsbLowLoad.Click += new System.EventHandler(tsbLowLoad_Click);
            this.ToolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.tscmbFTLGHR = new System.Windows.Forms.ToolStripComboBox();
            this.tscmbFTLGHR.SelectedIndexChanged += new System.EventHandler(tscmbFTLGHR_SelectedIndexChanged);
            this.tsBaselineData = new System.Windows.Forms.ToolStrip();
            this.tslSummaries = new System.Windows.Forms.ToolStripLabel();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbEvaluate = new System.Windows.Forms.ToolStripButton();
            this.tsbEvaluate.CheckStateChanged += new System.EventHandler(tsbEvaluate_CheckStateChanged);
            this.ToolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbData = new System.Windows.Forms.ToolStripButton();
            this.tsbData.CheckStateChanged += new System.EventHandler(tsbData_CheckStateChanged);
            this.ToolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.tspbDataProgress = new System.Windows.Forms.ToolStripProgressBar();
            this.tsbDataCancel = new System.Windows.Forms.ToolStripButton();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            this.pnlSplitTop.SuspendLayout();
            this.pnlFFTLTopData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.xgcFFTLBases).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.dataRowTemplate1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ColumnManagerRow1).BeginInit();
            this.tsBaselines.SuspendLayout();
            this.pnlSplitBottom.SuspendLayout();
            this.pnlSplitBottomWToolStrip.SuspendLayout();
            this.pnlFFTLTestData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.xgcFFTLHourlyData).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.dataRowTemplate2).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ColumnManagerRow2).BeginInit();
            this.pnlFFTLTestSummary.SuspendLayout();
            this.tsBaselineOptions.SuspendLayout();
            this.tsBaselineData.SuspendLayout();
            this.SuspendLayout();
            // 
            // SplitContainer1
            // 
            this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitContainer1.Location = new System.Drawing.Point(0, 0);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.SplitContainer1.Panel1.Controls.Add(this.pnlSplitTop);
            this.SplitContainer1.Panel2.Controls.Add(this.pnlSplitBottom);
            this.SplitContainer1.Size = new System.Drawing.Size(604, 436);
            this.SplitContainer1.SplitterDistance = 107;
            this.SplitContainer1.TabIndex = 0;
            // 
            // pnlSplitTop
            // 
            this.pnlSplitTop.Controls.Add(this.pnlFFTLTopData);
            this.pnlSplitTop.Controls.Add(this.tsBaselines);
            this.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSplitTop.Location = new System.Drawing.Point(0, 0);
            this.pnlSplitTop.Name = "pnlSplitTop";
            this.pnlSplitTop.Size = new System.Drawing.Size(604, 107);
            this.pnlSplitTop.TabIndex = 0;
            // 
            // pnlFFTLTopData
            // 
            this.pnlFFTLTopData.Controls.Add(this.xgcFFTLBases);
            this.pnlFFTLTopData.Location = new System.Drawing.Point(45, 28);
            this.pnlFFTLTopData.Name = "pnlFFTLTopData";
            this.pnlFFTLTopData.Size = new System.Drawing.Size(274, 77);
            this.pnlFFTLTopData.TabIndex = 0;
            // 
            // xgcFFTLBases
            // 
            this.xgcFFTLBases.DataRowTemplate = this.dataRowTemplate1;
            this.xgcFFTLBases.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xgcFFTLBases.FixedHeaderRows.Add(this.ColumnManagerRow1);
            this.xgcFFTLBases.Location = new System.Drawing.Point(0, 0);
            this.xgcFFTLBases.Name = "xgcFFTLBases";
            this.xgcFFTLBases.Size = new System.Drawing.Size(274, 77);
            this.xgcFFTLBases.TabIndex = 0;
            // 
            // tsBaselines
            // 
            this.tsBaselines.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsBaselines.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.tslBaselines, this.ToolStripSeparator1, this.tsbCreate, this.tsbDelete, this.ToolStripSeparator4, this.tsbNext, this.tsbPrevious, this.ToolStripSeparator5, this.tspbBaselinesProgress, this.tsbBaselinesCancel });
            this.tsBaselines.Location = new System.Drawing.Point(0, 0);
            this.tsBaselines.Name = "tsBaselines";
            this.tsBaselines.Size = new System.Drawing.Size(604, 25);
            this.tsBaselines.TabIndex = 1;
            this.tsBaselines.Text = "ToolStrip1";
            // 
            // tslBaselines
            // 
            this.tslBaselines.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Bold);
            this.tslBaselines.Name = "tslBaselines";
            this.tslBaselines.Size = new System.Drawing.Size(186, 22);
            this.tslBaselines.Text = "Fuel Flow-to-Load Baselines";
            this.tslBaselines.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ToolStripSeparator1
            // 
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbCreate
            // 
            this.tsbCreate.Image = (System.Drawing.Image)resources.GetObject("tsbCreate.Image");
            this.tsbCreate.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCreate.Name = "tsbCreate";
            this.tsbCreate.Size = new System.Drawing.Size(150, 22);
            this.tsbCreate.Text = "Create Fuel Flow-To-Load Baseline";
            // 
            // tsbDelete
            // 
            this.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbDelete.Image = (System.Drawing.Image)resources.GetObject("tsbDelete.Image");
            this.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbDelete.Name = "tsbDelete";
            this.tsbDelete.Size = new System.Drawing.Size(23, 22);
            this.tsbDelete.Text = "ToolStripButton4";
            this.tsbDelete.ToolTipText = "Delete Test";
            // 
            // ToolStripSeparator4
            // 
            this.ToolStripSeparator4.Name = "ToolStripSeparator4";
            this.ToolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbNext
            // 
            this.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbNext.Image = (System.Drawing.Image)resources.GetObject("tsbNext.Image");
            this.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbNext.Name = "tsbNext";
            this.tsbNext.Size = new System.Drawing.Size(23, 22);
            this.tsbNext.ToolTipText = "Next Baseline Test";
            // 
            // tsbPrevious
            // 
            this.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbPrevious.Image = (System.Drawing.Image)resources.GetObject("tsbPrevious.Image");
            this.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbPrevious.Name = "tsbPrevious";
            this.tsbPrevious.Size = new System.Drawing.Size(23, 22);
            this.tsbPrevious.ToolTipText = "Previous Baseline Test";
            // 
            // ToolStripSeparator5
            // 
            this.ToolStripSeparator5.Name = "ToolStripSeparator5";
            this.ToolStripSeparator5.Size = new System.Drawing.Size(6, 25);
            // 
            // tspbBaselinesProgress
            // 
            this.tspbBaselinesProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tspbBaselinesProgress.Name = "tspbBaselinesProgress";
            this.tspbBaselinesProgress.Size = new System.Drawing.Size(100, 22);
            // 
            // tsbBaselinesCancel
            // 
            this.tsbBaselinesCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tsbBaselinesCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbBaselinesCancel.Image = (System.Drawing.Image)resources.GetObject("tsbBaselinesCancel.Image");
            this.tsbBaselinesCancel.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbBaselinesCancel.Name = "tsbBaselinesCancel";
            this.tsbBaselinesCancel.Size = new System.Drawing.Size(43, 22);
            this.tsbBaselinesCancel.Text = "Cancel";
            // 
            // pnlSplitBottom
            // 
            this.pnlSplitBottom.Controls.Add(this.pnlSplitBottomWToolStrip);
            this.pnlSplitBottom.Controls.Add(this.tsBaselineOptions);
            this.pnlSplitBottom.Controls.Add(this.tsBaselineData);
            this.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSplitBottom.Location = new System.Drawing.Point(0, 0);
            this.pnlSplitBottom.Name = "pnlSplitBottom";
            this.pnlSplitBottom.Size = new System.Drawing.Size(604, 325);
            this.pnlSplitBottom.TabIndex = 0;
            // 
            // pnlSplitBottomWToolStrip
            // 
            this.pnlSplitBottomWToolStrip.Controls.Add(this.pnlFFTLTestData);
            this.pnlSplitBottomWToolStrip.Controls.Add(this.pnlFFTLTestSummary);
            this.pnlSplitBottomWToolStrip.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSplitBottomWToolStrip.Location = new System.Drawing.Point(0, 50);
            this.pnlSplitBottomWToolStrip.Name = "pnlSplitBottomWToolStrip";
            this.pnlSplitBottomWToolStrip.Size = new System.Drawing.Size(604, 275);
            this.pnlSplitBottomWToolStrip.TabIndex = 4;
            // 
            // pnlFFTLTestData
            // 
            this.pnlFFTLTestData.Controls.Add(this.xgcFFTLHourlyData);
            this.pnlFFTLTestData.Location = new System.Drawing.Point(3, 32);
            this.pnlFFTLTestData.Name = "pnlFFTLTestData";
            this.pnlFFTLTestData.Size = new System.Drawing.Size(197, 94);
            this.pnlFFTLTestData.TabIndex = 3;
            // 
            // xgcFFTLHourlyData
            // 
            this.xgcFFTLHourlyData.DataRowTemplate = this.dataRowTemplate2;
            this.xgcFFTLHourlyData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xgcFFTLHourlyData.FixedHeaderRows.Add(this.ColumnManagerRow2);
            this.xgcFFTLHourlyData.Location = new System.Drawing.Point(0, 0);
            this.xgcFFTLHourlyData.Name = "xgcFFTLHourlyData";
            this.xgcFFTLHourlyData.Size = new System.Drawing.Size(197, 94);
            this.xgcFFTLHourlyData.TabIndex = 0;
            // 
            // pnlFFTLTestSummary
            // 
            this.pnlFFTLTestSummary.AutoScroll = true;
            this.pnlFFTLTestSummary.AutoScrollMinSize = new System.Drawing.Size(458, 383);
            this.pnlFFTLTestSummary.Controls.Add(this.FftlBase);
            this.pnlFFTLTestSummary.Location = new System.Drawing.Point(88, 17);
            this.pnlFFTLTestSummary.Name = "pnlFFTLTestSummary";
            this.pnlFFTLTestSummary.Size = new System.Drawing.Size(335, 215);
            this.pnlFFTLTestSummary.TabIndex = 2;
            // 
            // FftlBase
            // 
            this.FftlBase.Location = new System.Drawing.Point(3, 3);
            this.FftlBase.MonitorPlan = null;
            this.FftlBase.Name = "FftlBase";
            this.FftlBase.QATestSummaryData = null;
            this.FftlBase.ReadOnly = false;
            this.FftlBase.Size = new System.Drawing.Size(446, 378);
            this.FftlBase.TabIndex = 0;
            // 
            // tsBaselineOptions
            // 
            this.tsBaselineOptions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsBaselineOptions.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.tscmbFinishTime, this.tstbFinishTime, this.tsbRefreshFinish, this.ToolStripSeparator3, this.tsbCofire, this.tsbRamping, this.tsbLowLoad, this.ToolStripSeparator8, this.tscmbFTLGHR });
            this.tsBaselineOptions.Location = new System.Drawing.Point(0, 25);
            this.tsBaselineOptions.Name = "tsBaselineOptions";
            this.tsBaselineOptions.Size = new System.Drawing.Size(604, 25);
            this.tsBaselineOptions.TabIndex = 3;
            this.tsBaselineOptions.Text = "ToolStrip1";
            // 
            // tscmbFinishTime
            // 
            this.tscmbFinishTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscmbFinishTime.Margin = new System.Windows.Forms.Padding(20, 0, 1, 0);
            this.tscmbFinishTime.Name = "tscmbFinishTime";
            this.tscmbFinishTime.Size = new System.Drawing.Size(121, 25);
            // 
            // tstbFinishTime
            // 
            this.tstbFinishTime.Margin = new System.Windows.Forms.Padding(3, 0, 1, 0);
            this.tstbFinishTime.Name = "tstbFinishTime";
            this.tstbFinishTime.Size = new System.Drawing.Size(100, 25);
            // 
            // tsbRefreshFinish
            // 
            this.tsbRefreshFinish.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbRefreshFinish.Image = (System.Drawing.Image)resources.GetObject("tsbRefreshFinish.Image");
            this.tsbRefreshFinish.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRefreshFinish.Name = "tsbRefreshFinish";
            this.tsbRefreshFinish.Size = new System.Drawing.Size(23, 22);
            // 
            // ToolStripSeparator3
            // 
            this.ToolStripSeparator3.Name = "ToolStripSeparator3";
            this.ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbCofire
            // 
            this.tsbCofire.CheckOnClick = true;
            this.tsbCofire.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbCofire.Image = (System.Drawing.Image)resources.GetObject("tsbCofire.Image");
            this.tsbCofire.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCofire.Name = "tsbCofire";
            this.tsbCofire.Size = new System.Drawing.Size(40, 22);
            this.tsbCofire.Text = "Cofire";
            // 
            // tsbRamping
            // 
            this.tsbRamping.CheckOnClick = true;
            this.tsbRamping.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbRamping.Image = (System.Drawing.Image)resources.GetObject("tsbRamping.Image");
            this.tsbRamping.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRamping.Name = "tsbRamping";
            this.tsbRamping.Size = new System.Drawing.Size(52, 22);
            this.tsbRamping.Text = "Ramping";
            // 
            // tsbLowLoad
            // 
            this.tsbLowLoad.CheckOnClick = true;
            this.tsbLowLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbLowLoad.Image = (System.Drawing.Image)resources.GetObject("tsbLowLoad.Image");
            this.tsbLowLoad.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbLowLoad.Name = "tsbLowLoad";
            this.tsbLowLoad.Size = new System.Drawing.Size(56, 22);
            this.tsbLowLoad.Text = "Low Load";
            // 
            // ToolStripSeparator8
            // 
            this.ToolStripSeparator8.Name = "ToolStripSeparator8";
            this.ToolStripSeparator8.Size = new System.Drawing.Size(6, 25);
            // 
            // tscmbFTLGHR
            // 
            this.tscmbFTLGHR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscmbFTLGHR.Name = "tscmbFTLGHR";
            this.tscmbFTLGHR.Size = new System.Drawing.Size(121, 25);
            // 
            // tsBaselineData
            // 
            this.tsBaselineData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsBaselineData.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.tslSummaries, this.ToolStripSeparator2, this.tsbEvaluate, this.ToolStripSeparator6, this.tsbData, this.ToolStripSeparator7, this.tspbDataProgress, this.tsbDataCancel });
            this.tsBaselineData.Location = new System.Drawing.Point(0, 0);
            this.tsBaselineData.Name = "tsBaselineData";
            this.tsBaselineData.Size = new System.Drawing.Size(604, 25);
            this.tsBaselineData.TabIndex = 2;
            this.tsBaselineData.Text = "ToolStrip1";
            // 
            // tslSummaries
            // 
            this.tslSummaries.AutoSize = false;
            this.tslSummaries.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Bold);
            this.tslSummaries.Name = "tslSummaries";
            this.tslSummaries.Size = new System.Drawing.Size(186, 22);
            this.tslSummaries.Text = "Test Summary Data";
            this.tslSummaries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbEvaluate
            // 
            this.tsbEvaluate.CheckOnClick = true;
            this.tsbEvaluate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbEvaluate.Image = (System.Drawing.Image)resources.GetObject("tsbEvaluate.Image");
            this.tsbEvaluate.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbEvaluate.Name = "tsbEvaluate";
            this.tsbEvaluate.Size = new System.Drawing.Size(53, 22);
            this.tsbEvaluate.Text = "Evaluate";
            // 
            // ToolStripSeparator6
            // 
            this.ToolStripSeparator6.Name = "ToolStripSeparator6";
            this.ToolStripSeparator6.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbData
            // 
            this.tsbData.CheckOnClick = true;
            this.tsbData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbData.Image = (System.Drawing.Image)resources.GetObject("tsbData.Image");
            this.tsbData.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbData.Name = "tsbData";
            this.tsbData.Size = new System.Drawing.Size(34, 22);
            this.tsbData.Text = "Data";
            // 
            // ToolStripSeparator7
            // 
            this.ToolStripSeparator7.Name = "ToolStripSeparator7";
            this.ToolStripSeparator7.Size = new System.Drawing.Size(6, 25);
            // 
            // tspbDataProgress
            // 
            this.tspbDataProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tspbDataProgress.Name = "tspbDataProgress";
            this.tspbDataProgress.Size = new System.Drawing.Size(100, 22);
            // 
            // tsbDataCancel
            // 
            this.tsbDataCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tsbDataCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbDataCancel.Image = (System.Drawing.Image)resources.GetObject("tsbDataCancel.Image");
            this.tsbDataCancel.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbDataCancel.Name = "tsbDataCancel";
            this.tsbDataCancel.Size = new System.Drawing.Size(43, 22);
            this.tsbDataCancel.Text = "Cancel";
            // 
            // EditorFFTLBaseline
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.SplitContainer1);
            this.Name = "EditorFFTLBase";
            this.Size = new System.Drawing.Size(604, 436);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            this.SplitContainer1.ResumeLayout(false);
            this.pnlSplitTop.ResumeLayout(false);
            this.pnlSplitTop.PerformLayout();
            this.pnlFFTLTopData.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.xgcFFTLBases).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.dataRowTemplate1).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ColumnManagerRow1).EndInit();
            this.tsBaselines.ResumeLayout(false);
            this.tsBaselines.PerformLayout();
            this.pnlSplitBottom.ResumeLayout(false);
            this.pnlSplitBottom.PerformLayout();
            this.pnlSplitBottomWToolStrip.ResumeLayout(false);
            this.pnlFFTLTestData.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.xgcFFTLHourlyData).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.dataRowTemplate2).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ColumnManagerRow2).EndInit();
            this.pnlFFTLTestSummary.ResumeLayout(false);
            this.tsBaselineOptions.ResumeLayout(false);
            this.tsBaselineOptions.PerformLayout();
            this.tsBaselineData.ResumeLayout(false);
            this.tsBaselineData.PerformLayout();
            this.ResumeLayout(false);
        }

        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.Panel pnlSplitTop;
        internal System.Windows.Forms.Panel pnlSplitBottom;
        internal System.Windows.Forms.Panel pnlFFTLTopData;
        internal Xceed.Grid.GridControl xgcFFTLBases;
        internal Xceed.Grid.DataRow dataRowTemplate1;
        internal Xceed.Grid.ColumnManagerRow ColumnManagerRow1;
        internal System.Windows.Forms.ToolStrip tsBaselines;
        internal System.Windows.Forms.ToolStrip tsBaselineData;
        internal System.Windows.Forms.ToolStrip tsBaselineOptions;
        internal System.Windows.Forms.ToolStripLabel tslBaselines;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripLabel tslSummaries;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripButton tsbCreate;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        internal System.Windows.Forms.ToolStripButton tsbNext;
        internal System.Windows.Forms.ToolStripButton tsbPrevious;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        internal System.Windows.Forms.ToolStripButton tsbDelete;
        internal System.Windows.Forms.ToolStripProgressBar tspbBaselinesProgress;
        internal System.Windows.Forms.ToolStripButton tsbBaselinesCancel;
        internal System.Windows.Forms.ToolStripButton tsbEvaluate;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator6;
        internal System.Windows.Forms.ToolStripButton tsbData;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator7;
        internal System.Windows.Forms.ToolStripProgressBar tspbDataProgress;
        internal System.Windows.Forms.ToolStripButton tsbDataCancel;
        internal System.Windows.Forms.ToolStripButton tsbCofire;
        internal System.Windows.Forms.ToolStripButton tsbRamping;
        internal System.Windows.Forms.ToolStripButton tsbLowLoad;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator8;
        internal System.Windows.Forms.ToolStripTextBox tstbFinishTime;
        internal System.Windows.Forms.ToolStripComboBox tscmbFinishTime;
        internal System.Windows.Forms.ToolStripButton tsbRefreshFinish;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal System.Windows.Forms.Panel pnlSplitBottomWToolStrip;
        internal System.Windows.Forms.Panel pnlFFTLTestData;
        internal Xceed.Grid.GridControl xgcFFTLHourlyData;
        internal Xceed.Grid.DataRow dataRowTemplate2;
        internal Xceed.Grid.ColumnManagerRow ColumnManagerRow2;
        internal System.Windows.Forms.Panel pnlFFTLTestSummary;
        internal FFTLBaseline FftlBase;
        internal System.Windows.Forms.ToolStripComboBox tscmbFTLGHR;
    }
}
