/*
 * A WinForms user control that shows how hourly readings spread across an instrument range. It has
 * a row of three range percentages, a bar graph with vertical marks at 0, 20, 80 and 100 percent,
 * axis value labels under the graph, and up to five icon-plus-text summary lines. The nested data
 * class turns a RangeLevelCountSummary into ready-made strings and interval counts. Assigning that
 * object to RangeEvaluationData fills the labels and tooltips, picks which summary lines appear,
 * and passes the counts to the graph. It then runs the Resize handler, which places the 20%, 80%
 * and maximum labels against the control's current width.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Lantarel.Breeze.QACertMain.MonitoringPlanEvaluations;

namespace Lantarel.Breeze.UI.Editors.QA
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
    public class RangeEvaluationDisplay : UserControl
    {
        /// <summary>
        /// The object last passed to the RangeEvaluationData setter, kept only so the getter can
        /// return it; the labels are filled from it once and never read back.
        /// </summary>
        private RangeEvaluationDisplayData mDisplayData;
        /// <summary>
        /// Owns the tooltip component, so disposing this container in Dispose also releases the
        /// tooltip.
        /// </summary>
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.ToolTip ttToolTip;
        internal System.Windows.Forms.TableLayoutPanel tlpPercentageLayout;
        internal System.Windows.Forms.Label lblLessThan20;
        internal System.Windows.Forms.Label lblBetween20And80;
        internal System.Windows.Forms.Label lblGreaterThan80;
        /// <summary>
        /// Its vertical marks are set once in the constructor; its bars are replaced on every data
        /// assignment, and null clears them.
        /// </summary>
        internal EvaluationBarGraph grfRangeUsage;
        internal System.Windows.Forms.Label lblMinimumValue;
        internal System.Windows.Forms.Label lblMaximumValue;
        /// <summary>
        /// The PNG labels show only an image loaded from resources; each pairs with the Info label
        /// of the same number to make one summary row, rows 0 to 4 stacked from top to bottom.
        /// </summary>
        internal System.Windows.Forms.Label lblLine0PNG;
        internal System.Windows.Forms.Label lblLine1PNG;
        internal System.Windows.Forms.Label lblLine2PNG;
        internal System.Windows.Forms.Label lblLine3PNG;
        internal System.Windows.Forms.Label lbl20Percent;
        internal System.Windows.Forms.Label lbl80Percent;
        internal System.Windows.Forms.Label lblLine0Info;
        internal System.Windows.Forms.Label lblLine1Info;
        internal System.Windows.Forms.Label lblLine2Info;
        internal System.Windows.Forms.Label lblLine3Info;
        internal System.Windows.Forms.Label lbl0Percent;
        internal System.Windows.Forms.Label lblFullRange;
        /// <summary>
        /// Show the scale values at the 20% and 80% marks; hidden whenever no upper bound is known.
        /// </summary>
        internal System.Windows.Forms.Label lbl20PercentValue;
        internal System.Windows.Forms.Label lbl80PercentValue;
        internal System.Windows.Forms.Label lblLine4Info;
        internal System.Windows.Forms.Label lblLine4PNG;

        public RangeEvaluationDisplay()
        {
            InitializeComponent();
            // These percentages match the 0.2 and 0.8 factors the Resize handler uses to centre
            // the 20% and 80% labels.
            this.grfRangeUsage.SetVLinePercentages(new double[] { 0, 20, 80, 100 });
            this.grfRangeUsage.SetBarValues(null);
        }

        /// <summary>
        /// Assigning null resets every label to a placeholder; any other value overwrites all texts
        /// and visibilities, so results never depend on what was shown before.
        /// </summary>
        public RangeEvaluationDisplayData RangeEvaluationData
        {
            get { return this.mDisplayData; }
            set
            {
                if (value != null)
                {
                    this.ttToolTip.SetToolTip(this.lblLessThan20, value.LowRangeToolTip);
                    this.ttToolTip.SetToolTip(this.lblBetween20And80, value.MidRangeToolTip);
                    this.ttToolTip.SetToolTip(this.lblGreaterThan80, value.HighRangeToolTip);

                    this.lblMinimumValue.Text = value.LowerBoundValue;
                    this.lblMaximumValue.Text = value.UpperBoundValue;
                    // With no upper bound the 20% and 80% values mean nothing, so they are hidden.
                    // Otherwise SendToBack puts them at the back of the z-order, so overlapping
                    // labels such as the minimum and maximum draw over them.
                    if (String.IsNullOrEmpty(value.UpperBoundValue))
                    {
                        this.lbl20PercentValue.Visible = false;
                        this.lbl80PercentValue.Visible = false;
                    }
                    else
                    {
                        this.lbl20PercentValue.Text = value.TwentyPercentValue;
                        this.lbl20PercentValue.Visible = true;
                        this.lbl20PercentValue.SendToBack();
                        this.lbl80PercentValue.Text = value.EightyPercentValue;
                        this.lbl80PercentValue.Visible = true;
                        this.lbl80PercentValue.SendToBack();
                    }
                    this.lblLessThan20.Text = value.LowRangePercentage;
                    this.lblBetween20And80.Text = value.MidRangePercentage;
                    this.lblGreaterThan80.Text = value.HighRangePercentage;

                    // An empty string from the data class means no MEC or MPC limit exists, and
                    // that line is then left out.
                    bool bMEC = !String.IsNullOrEmpty(value.OverMECCount);
                    bool bMPC = !String.IsNullOrEmpty(value.OverMPCCount);
                    // Counts the optional rows skipped so far, in the order MPC, MEC, 2x, Invalid.
                    // Each skip moves every later row up one slot, so the shown rows stay packed
                    // under row 0.
                    int nHiddenLineCount = 0;
                    System.Windows.Forms.Label lblInfo = null;
                    System.Windows.Forms.Label lblPNG = null;

                    // An empty over-range text is treated as no data at all: only row 0 stays,
                    // showing a placeholder, and the other counts are ignored.
                    if (String.IsNullOrEmpty(value.OverRangeCount))
                    {
                        this.lblLine0Info.Text = "No Data Supplied";
                        this.lblLine1Info.Visible = false;
                        this.lblLine2Info.Visible = false;
                        this.lblLine3Info.Visible = false;
                        this.lblLine4Info.Visible = false;
                        this.lblLine1PNG.Visible = false;
                        this.lblLine2PNG.Visible = false;
                        this.lblLine3PNG.Visible = false;
                        this.lblLine4PNG.Visible = false;
                    }
                    else
                    {
                        this.lblLine0Info.Text = value.OverRangeCount;
                        if (bMPC)
                        {
                            this.lblLine1Info.Visible = true;
                            this.lblLine1Info.Text = value.OverMPCCount;
                            this.lblLine1PNG.Visible = true;
                        }
                        else
                        {
                            ++nHiddenLineCount;
                        }
                        if (bMEC)
                        {
                            // When MPC was skipped, MEC moves up from row 2 to row 1.
                            if (nHiddenLineCount == 0)
                            {
                                this.lblLine2Info.Visible = true;
                                this.lblLine2Info.Text = value.OverMECCount;
                                this.lblLine2PNG.Visible = true;
                            }
                            else
                            {
                                this.lblLine1Info.Visible = true;
                                this.lblLine1Info.Text = value.OverMECCount;
                                this.lblLine1PNG.Visible = true;
                            }
                        }
                        else
                        {
                            ++nHiddenLineCount;
                        }
                        if (String.IsNullOrEmpty(value.Marked2xCount))
                        {
                            ++nHiddenLineCount;
                        }
                        else
                        {
                            // The target row is 3 minus the skips: 0 skips gives row 3, 1 gives
                            // row 2, 2 gives row 1.
                            switch (nHiddenLineCount)
                            {
                                case 1:
                                    lblInfo = this.lblLine2Info;
                                    lblPNG = this.lblLine2PNG;
                                    break;
                                case 2:
                                    lblInfo = this.lblLine1Info;
                                    lblPNG = this.lblLine1PNG;
                                    break;
                                default:
                                    lblInfo = this.lblLine3Info;
                                    lblPNG = this.lblLine3PNG;
                                    break;
                            }
                            lblInfo.Visible = true;
                            lblInfo.Text = value.Marked2xCount;
                            lblPNG.Visible = true;
                        }
                        if (String.IsNullOrEmpty(value.InvalidCount))
                        {
                            ++nHiddenLineCount;
                        }
                        else
                        {
                            // The target row is 4 minus the skips. For example, with MPC and 2x
                            // missing but MEC and Invalid present, the count is 2 here, so the
                            // case for 1 puts Invalid on row 2, just below MEC on row 1.
                            switch (nHiddenLineCount - 1)
                            {
                                case 0:
                                    lblInfo = this.lblLine3Info;
                                    lblPNG = this.lblLine3PNG;
                                    break;
                                case 1:
                                    lblInfo = this.lblLine2Info;
                                    lblPNG = this.lblLine2PNG;
                                    break;
                                case 2:
                                    lblInfo = this.lblLine1Info;
                                    lblPNG = this.lblLine1PNG;
                                    break;
                                default:
                                    lblInfo = this.lblLine4Info;
                                    lblPNG = this.lblLine4PNG;
                                    break;
                            }
                            lblInfo.Visible = true;
                            lblInfo.Text = value.InvalidCount;
                            lblPNG.Visible = true;
                        }
                        // Rows at the bottom equal to the skip count are now unused and may still
                        // be visible from an earlier assignment, so they are hidden from row 4
                        // upward; with 2 skips, rows 4 and 3 are hidden.
                        if (nHiddenLineCount > 0)
                        {
                            this.lblLine4Info.Visible = false;
                            this.lblLine4PNG.Visible = false;
                        }
                        if (nHiddenLineCount > 1)
                        {
                            this.lblLine3Info.Visible = false;
                            this.lblLine3PNG.Visible = false;
                        }
                        if (nHiddenLineCount > 2)
                        {
                            this.lblLine2Info.Visible = false;
                            this.lblLine2PNG.Visible = false;
                        }
                        if (nHiddenLineCount > 3)
                        {
                            this.lblLine1Info.Visible = false;
                            this.lblLine1PNG.Visible = false;
                        }
                    }
                    lblInfo = null;
                    lblPNG = null;

                    // A null IntervalCounts, as from a data object built without a summary, clears
                    // the bars just as the null branch does.
                    this.grfRangeUsage.SetBarValues(value.IntervalCounts);
                }
                else
                {
                    // Null tooltip text removes the tooltips set by an earlier assignment.
                    this.ttToolTip.SetToolTip(this.lblLessThan20, null);
                    this.ttToolTip.SetToolTip(this.lblBetween20And80, null);
                    this.ttToolTip.SetToolTip(this.lblGreaterThan80, null);

                    this.lblMinimumValue.Text = "";
                    this.lblMaximumValue.Text = "";
                    this.lbl20PercentValue.Visible = false;
                    this.lbl80PercentValue.Visible = false;
                    this.lblLessThan20.Text = "---";
                    this.lblBetween20And80.Text = "---";
                    this.lblGreaterThan80.Text = "---";
                    this.lblLine0Info.Text = "No Data Supplied";
                    this.lblLine1Info.Visible = false;
                    this.lblLine1PNG.Visible = false;
                    this.lblLine2Info.Visible = false;
                    this.lblLine2PNG.Visible = false;
                    this.lblLine3Info.Visible = false;
                    this.lblLine3PNG.Visible = false;
                    this.lblLine4Info.Visible = false;
                    this.lblLine4PNG.Visible = false;
                    this.grfRangeUsage.SetBarValues(null);
                }
                this.mDisplayData = value;
                // New label texts change the widths of the autosized labels, so positions are
                // worked out again even when the control's size has not changed.
                this.RangeEvaluation_Resize(this, new EventArgs());
            }
        }

        /// <summary>
        /// Centres each 20% or 80% label on its fraction of the width inside the padding and
        /// right-aligns the 100% and maximum labels. Tops are copied from the 0% and minimum labels
        /// so each row stays level.
        /// </summary>
        private void RangeEvaluation_Resize(object sender, EventArgs e)
        {
            int nRightPadding = this.Padding.Right;
            int nLeftPadding = this.Padding.Left;
            int nWidth = this.Width;
            double dUsableWidth = nWidth - nRightPadding - nLeftPadding;

            this.lbl20Percent.Top = this.lbl0Percent.Top;
            // Example: width 474 with no padding and a label 27 wide gives round(94.8 - 13.5) =
            // 81, so the label's centre sits at about 94.
            this.lbl20Percent.Left = (int)Math.Round(0.2 * dUsableWidth - this.lbl20Percent.Width / 2.0) + nLeftPadding;
            this.lbl80Percent.Top = this.lbl0Percent.Top;
            this.lbl80Percent.Left = (int)Math.Round(0.8 * dUsableWidth - this.lbl80Percent.Width / 2.0) + nLeftPadding;
            this.lblFullRange.Top = this.lbl0Percent.Top;
            // Right-aligned against the full width minus right padding, not the padded usable
            // width.
            this.lblFullRange.Left = this.Width - this.lblFullRange.Width - nRightPadding;

            this.lbl20PercentValue.Top = this.lblMinimumValue.Top;
            this.lbl20PercentValue.Left = (int)Math.Round(0.2 * dUsableWidth - this.lbl20PercentValue.Width / 2.0) + nLeftPadding;
            this.lbl80PercentValue.Top = this.lblMinimumValue.Top;
            this.lbl80PercentValue.Left = (int)Math.Round(0.8 * dUsableWidth - this.lbl80PercentValue.Width / 2.0) + nLeftPadding;
            this.lblMaximumValue.Top = this.lblMinimumValue.Top;
            this.lblMaximumValue.Left = nWidth - this.lblMaximumValue.Width - nRightPadding;
        }

        /// <summary>
        /// Standard designer pattern: the components container is disposed only when called from
        /// Dispose(), and the base class is disposed even if that throws.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds the child controls at their designer sizes, a 474 by 371 layout. The percentage
        /// row is a three-column table of 25/50/25 percent. Bottom-anchored labels keep their
        /// distance from the lower edge when the control resizes, and the Resize handler is
        /// attached last, after the layout is complete.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RangeEvaluationDisplay));
            this.ttToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.tlpPercentageLayout = new System.Windows.Forms.TableLayoutPanel();
            this.lblLessThan20 = new System.Windows.Forms.Label();
            this.lblBetween20And80 = new System.Windows.Forms.Label();
            this.lblGreaterThan80 = new System.Windows.Forms.Label();
            this.grfRangeUsage = new EvaluationBarGraph();
            this.lblMinimumValue = new System.Windows.Forms.Label();
            this.lblMaximumValue = new System.Windows.Forms.Label();
            this.lblLine0PNG = new System.Windows.Forms.Label();
            this.lblLine1PNG = new System.Windows.Forms.Label();
            this.lblLine2PNG = new System.Windows.Forms.Label();
            this.lblLine3PNG = new System.Windows.Forms.Label();
            this.lbl20Percent = new System.Windows.Forms.Label();
            this.lbl80Percent = new System.Windows.Forms.Label();
            this.lblLine0Info = new System.Windows.Forms.Label();
            this.lblLine1Info = new System.Windows.Forms.Label();
            this.lblLine2Info = new System.Windows.Forms.Label();
            this.lblLine3Info = new System.Windows.Forms.Label();
            this.lbl0Percent = new System.Windows.Forms.Label();
            this.lblFullRange = new System.Windows.Forms.Label();
            this.lbl20PercentValue = new System.Windows.Forms.Label();
            this.lbl80PercentValue = new System.Windows.Forms.Label();
            this.lblLine4Info = new System.Windows.Forms.Label();
            this.lblLine4PNG = new System.Windows.Forms.Label();
            this.tlpPercentageLayout.SuspendLayout();
            this.SuspendLayout();
            //
            // tlpPercentageLayout
            //
            this.tlpPercentageLayout.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.tlpPercentageLayout.ColumnCount = 3;
            this.tlpPercentageLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tlpPercentageLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tlpPercentageLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tlpPercentageLayout.Controls.Add(this.lblLessThan20, 0, 0);
            this.tlpPercentageLayout.Controls.Add(this.lblBetween20And80, 1, 0);
            this.tlpPercentageLayout.Controls.Add(this.lblGreaterThan80, 2, 0);
            this.tlpPercentageLayout.Location = new System.Drawing.Point(0, 0);
            this.tlpPercentageLayout.Margin = new System.Windows.Forms.Padding(0);
            this.tlpPercentageLayout.Name = "tlpPercentageLayout";
            this.tlpPercentageLayout.RowCount = 1;
            this.tlpPercentageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpPercentageLayout.Size = new System.Drawing.Size(474, 19);
            this.tlpPercentageLayout.TabIndex = 0;
            //
            // lblLessThan20
            //
            this.lblLessThan20.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblLessThan20.Location = new System.Drawing.Point(0, 0);
            this.lblLessThan20.Margin = new System.Windows.Forms.Padding(0);
            this.lblLessThan20.Name = "lblLessThan20";
            this.lblLessThan20.Size = new System.Drawing.Size(118, 19);
            this.lblLessThan20.TabIndex = 0;
            this.lblLessThan20.Text = "000.0%";
            this.lblLessThan20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            //
            // lblBetween20And80
            //
            this.lblBetween20And80.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblBetween20And80.Location = new System.Drawing.Point(118, 0);
            this.lblBetween20And80.Margin = new System.Windows.Forms.Padding(0);
            this.lblBetween20And80.Name = "lblBetween20And80";
            this.lblBetween20And80.Size = new System.Drawing.Size(237, 19);
            this.lblBetween20And80.TabIndex = 1;
            this.lblBetween20And80.Text = "000.0%";
            this.lblBetween20And80.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            //
            // lblGreaterThan80
            //
            this.lblGreaterThan80.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblGreaterThan80.Location = new System.Drawing.Point(355, 0);
            this.lblGreaterThan80.Margin = new System.Windows.Forms.Padding(0);
            this.lblGreaterThan80.Name = "lblGreaterThan80";
            this.lblGreaterThan80.Size = new System.Drawing.Size(119, 19);
            this.lblGreaterThan80.TabIndex = 2;
            this.lblGreaterThan80.Text = "000.0%";
            this.lblGreaterThan80.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            //
            // grfRangeUsage
            //
            this.grfRangeUsage.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.grfRangeUsage.Location = new System.Drawing.Point(0, 23);
            this.grfRangeUsage.Margin = new System.Windows.Forms.Padding(0);
            this.grfRangeUsage.Name = "grfRangeUsage";
            this.grfRangeUsage.Size = new System.Drawing.Size(474, 236);
            this.grfRangeUsage.TabIndex = 1;
            //
            // lblMinimumValue
            //
            this.lblMinimumValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblMinimumValue.AutoSize = true;
            this.lblMinimumValue.Location = new System.Drawing.Point(0, 259);
            this.lblMinimumValue.Name = "lblMinimumValue";
            this.lblMinimumValue.Size = new System.Drawing.Size(55, 13);
            this.lblMinimumValue.TabIndex = 2;
            this.lblMinimumValue.Text = "00000000";
            //
            // lblMaximumValue
            //
            this.lblMaximumValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.lblMaximumValue.AutoSize = true;
            this.lblMaximumValue.Location = new System.Drawing.Point(416, 259);
            this.lblMaximumValue.Name = "lblMaximumValue";
            this.lblMaximumValue.Size = new System.Drawing.Size(55, 13);
            this.lblMaximumValue.TabIndex = 3;
            this.lblMaximumValue.Text = "00000000";
            //
            // lblLine0PNG
            //
            this.lblLine0PNG.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine0PNG.Image = (System.Drawing.Image)resources.GetObject("lblLine0PNG.Image");
            this.lblLine0PNG.Location = new System.Drawing.Point(0, 289);
            this.lblLine0PNG.Margin = new System.Windows.Forms.Padding(0);
            this.lblLine0PNG.Name = "lblLine0PNG";
            this.lblLine0PNG.Size = new System.Drawing.Size(16, 16);
            this.lblLine0PNG.TabIndex = 4;
            //
            // lblLine1PNG
            //
            this.lblLine1PNG.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine1PNG.Image = (System.Drawing.Image)resources.GetObject("lblLine1PNG.Image");
            this.lblLine1PNG.Location = new System.Drawing.Point(0, 305);
            this.lblLine1PNG.Name = "lblLine1PNG";
            this.lblLine1PNG.Size = new System.Drawing.Size(16, 16);
            this.lblLine1PNG.TabIndex = 5;
            //
            // lblLine2PNG
            //
            this.lblLine2PNG.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine2PNG.Image = (System.Drawing.Image)resources.GetObject("lblLine2PNG.Image");
            this.lblLine2PNG.Location = new System.Drawing.Point(0, 321);
            this.lblLine2PNG.Name = "lblLine2PNG";
            this.lblLine2PNG.Size = new System.Drawing.Size(16, 16);
            this.lblLine2PNG.TabIndex = 6;
            //
            // lblLine3PNG
            //
            this.lblLine3PNG.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine3PNG.Image = (System.Drawing.Image)resources.GetObject("lblLine3PNG.Image");
            this.lblLine3PNG.Location = new System.Drawing.Point(0, 337);
            this.lblLine3PNG.Name = "lblLine3PNG";
            this.lblLine3PNG.Size = new System.Drawing.Size(16, 16);
            this.lblLine3PNG.TabIndex = 7;
            //
            // lbl20Percent
            //
            this.lbl20Percent.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lbl20Percent.AutoSize = true;
            this.lbl20Percent.Location = new System.Drawing.Point(141, 272);
            this.lbl20Percent.Name = "lbl20Percent";
            this.lbl20Percent.Size = new System.Drawing.Size(27, 13);
            this.lbl20Percent.TabIndex = 8;
            this.lbl20Percent.Text = "20%";
            //
            // lbl80Percent
            //
            this.lbl80Percent.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lbl80Percent.AutoSize = true;
            this.lbl80Percent.Location = new System.Drawing.Point(276, 272);
            this.lbl80Percent.Name = "lbl80Percent";
            this.lbl80Percent.Size = new System.Drawing.Size(27, 13);
            this.lbl80Percent.TabIndex = 9;
            this.lbl80Percent.Text = "80%";
            //
            // lblLine0Info
            //
            this.lblLine0Info.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine0Info.AutoSize = true;
            this.lblLine0Info.Location = new System.Drawing.Point(19, 290);
            this.lblLine0Info.Name = "lblLine0Info";
            this.lblLine0Info.Size = new System.Drawing.Size(173, 13);
            this.lblLine0Info.TabIndex = 10;
            this.lblLine0Info.Text = "0000 Hour(s) over instrument range";
            //
            // lblLine1Info
            //
            this.lblLine1Info.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine1Info.AutoSize = true;
            this.lblLine1Info.Location = new System.Drawing.Point(19, 306);
            this.lblLine1Info.Name = "lblLine1Info";
            this.lblLine1Info.Size = new System.Drawing.Size(145, 13);
            this.lblLine1Info.TabIndex = 11;
            this.lblLine1Info.Text = "0000 Hour(s) over MPC/MPF";
            //
            // lblLine2Info
            //
            this.lblLine2Info.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine2Info.AutoSize = true;
            this.lblLine2Info.Location = new System.Drawing.Point(19, 322);
            this.lblLine2Info.Name = "lblLine2Info";
            this.lblLine2Info.Size = new System.Drawing.Size(156, 13);
            this.lblLine2Info.TabIndex = 12;
            this.lblLine2Info.Text = "0000 Hour(s) marked over MEC";
            //
            // lblLine3Info
            //
            this.lblLine3Info.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine3Info.AutoSize = true;
            this.lblLine3Info.Location = new System.Drawing.Point(19, 338);
            this.lblLine3Info.Name = "lblLine3Info";
            this.lblLine3Info.Size = new System.Drawing.Size(218, 13);
            this.lblLine3Info.TabIndex = 13;
            this.lblLine3Info.Text = "0000 Hour(s) marked with 200% replacement";
            //
            // lbl0Percent
            //
            this.lbl0Percent.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lbl0Percent.AutoSize = true;
            this.lbl0Percent.Location = new System.Drawing.Point(0, 272);
            this.lbl0Percent.Name = "lbl0Percent";
            this.lbl0Percent.Size = new System.Drawing.Size(21, 13);
            this.lbl0Percent.TabIndex = 14;
            this.lbl0Percent.Text = "0%";
            //
            // lblFullRange
            //
            this.lblFullRange.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.lblFullRange.AutoSize = true;
            this.lblFullRange.Location = new System.Drawing.Point(438, 272);
            this.lblFullRange.Name = "lblFullRange";
            this.lblFullRange.Size = new System.Drawing.Size(33, 13);
            this.lblFullRange.TabIndex = 15;
            this.lblFullRange.Text = "100%";
            //
            // lbl20PercentValue
            //
            this.lbl20PercentValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lbl20PercentValue.AutoSize = true;
            this.lbl20PercentValue.Location = new System.Drawing.Point(126, 259);
            this.lbl20PercentValue.Name = "lbl20PercentValue";
            this.lbl20PercentValue.Size = new System.Drawing.Size(55, 13);
            this.lbl20PercentValue.TabIndex = 16;
            this.lbl20PercentValue.Text = "00000000";
            //
            // lbl80PercentValue
            //
            this.lbl80PercentValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lbl80PercentValue.AutoSize = true;
            this.lbl80PercentValue.Location = new System.Drawing.Point(257, 259);
            this.lbl80PercentValue.Name = "lbl80PercentValue";
            this.lbl80PercentValue.Size = new System.Drawing.Size(55, 13);
            this.lbl80PercentValue.TabIndex = 17;
            this.lbl80PercentValue.Text = "00000000";
            //
            // lblLine4Info
            //
            this.lblLine4Info.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine4Info.AutoSize = true;
            this.lblLine4Info.Location = new System.Drawing.Point(19, 354);
            this.lblLine4Info.Name = "lblLine4Info";
            this.lblLine4Info.Size = new System.Drawing.Size(100, 13);
            this.lblLine4Info.TabIndex = 19;
            this.lblLine4Info.Text = "0000 Invalid hour(s)";
            //
            // lblLine4PNG
            //
            this.lblLine4PNG.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblLine4PNG.Image = (System.Drawing.Image)resources.GetObject("lblLine4PNG.Image");
            this.lblLine4PNG.Location = new System.Drawing.Point(0, 353);
            this.lblLine4PNG.Name = "lblLine4PNG";
            this.lblLine4PNG.Size = new System.Drawing.Size(16, 16);
            this.lblLine4PNG.TabIndex = 18;
            //
            // RangeEvaluationDisplay
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblLine4Info);
            this.Controls.Add(this.lblLine4PNG);
            this.Controls.Add(this.lbl80PercentValue);
            this.Controls.Add(this.lbl20PercentValue);
            this.Controls.Add(this.lblFullRange);
            this.Controls.Add(this.lbl0Percent);
            this.Controls.Add(this.lblLine3Info);
            this.Controls.Add(this.lblLine2Info);
            this.Controls.Add(this.lblLine1Info);
            this.Controls.Add(this.lblLine0Info);
            this.Controls.Add(this.lbl80Percent);
            this.Controls.Add(this.lbl20Percent);
            this.Controls.Add(this.lblLine3PNG);
            this.Controls.Add(this.lblLine2PNG);
            this.Controls.Add(this.lblLine1PNG);
            this.Controls.Add(this.lblLine0PNG);
            this.Controls.Add(this.lblMaximumValue);
            this.Controls.Add(this.lblMinimumValue);
            this.Controls.Add(this.grfRangeUsage);
            this.Controls.Add(this.tlpPercentageLayout);
            this.Name = "RangeEvaluation";
            this.Size = new System.Drawing.Size(474, 371);
            this.tlpPercentageLayout.ResumeLayout(false);
            this.Resize += new System.EventHandler(this.RangeEvaluation_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Holds the display text for one evaluation. Each field goes straight into a label or
        /// tooltip, and empty strings tell the setter to hide the matching line.
        /// </summary>
        public class RangeEvaluationDisplayData
        {
            public string LowerBoundValue;
            public string TwentyPercentValue;
            public string EightyPercentValue;
            public string UpperBoundValue;
            public string LowRangePercentage;
            public string LowRangeToolTip;
            public string MidRangePercentage;
            public string MidRangeToolTip;
            public string HighRangePercentage;
            public string HighRangeToolTip;
            /// <summary>
            /// An empty value makes the display show only a placeholder line; the null-summary
            /// constructor stores a placeholder text here, which is shown as the line itself.
            /// </summary>
            public string OverRangeCount;
            public string OverMECCount;
            /// <summary>
            /// Empty when no MPC limit exists. OverMECCount follows the same rule for MEC.
            /// </summary>
            public string OverMPCCount;
            public string Marked2xCount;
            public string InvalidCount;
            public int[] IntervalCounts;

            /// <summary>
            /// Leaves every field null, which the display treats like the no-data case: placeholder
            /// row 0, hidden value labels and no bars.
            /// </summary>
            public RangeEvaluationDisplayData()
            {
            }
            /// <summary>
            /// With a summary, every text field is filled. Only the MPC and MEC lines can be empty,
            /// so the over-range, 2x and Invalid rows always show, even when their counts are zero.
            /// </summary>
            public RangeEvaluationDisplayData(RangeLevelCountSummary rangecount, string uom = null, bool isFlow = false)
            {
                if (rangecount != null)
                {
                    this.LowerBoundValue = "0";
                    // The unit is appended only to the lower bound; the upper bound is the bare
                    // number.
                    this.UpperBoundValue = rangecount.UpperBound.ToString();
                    if (!String.IsNullOrEmpty(uom))
                    {
                        this.LowerBoundValue = LowerBoundValue + " " + uom;
                    }
                    this.IntervalCounts = rangecount.DetailedIntervalCounts;
                    // Tooltips give raw hour counts, while the labels below give those counts as
                    // percentages.
                    this.LowRangeToolTip = String.Format("{0} hours", rangecount[RangeLevelCountSummary.RangeLevelEnum.Low]);
                    this.MidRangeToolTip = String.Format("{0} hours", rangecount[RangeLevelCountSummary.RangeLevelEnum.Mid]);
                    this.HighRangeToolTip = String.Format("{0} hours", rangecount[RangeLevelCountSummary.RangeLevelEnum.High]);
                    this.OverRangeCount = String.Format("{0} Hour(s) over instrument range", rangecount.AboveUpperBoundaryCount);
                    // The isFlow flag changes only the label text between MPC and MPF; the count,
                    // limit and unit come from the same summary members either way.
                    if (rangecount.MPC.HasValue)
                    {
                        if (!isFlow)
                        {
                            this.OverMPCCount = String.Format("{0} Hour(s) over MPC ({1} {2})", rangecount.OverMPCCount, rangecount.MPC.Value, rangecount.UOM);
                        }
                        else
                        {
                            this.OverMPCCount = String.Format("{0} Hour(s) over MPF ({1} {2})", rangecount.OverMPCCount, rangecount.MPC.Value, rangecount.UOM);
                        }
                    }
                    else
                    {
                        this.OverMPCCount = "";
                    }
                    if (rangecount.MEC.HasValue)
                    {
                        this.OverMECCount = String.Format("{0} Hour(s) over MEC ({1} {2})", rangecount.OverMECCount, rangecount.MEC.Value, rangecount.UOM);
                    }
                    else
                    {
                        this.OverMECCount = "";
                    }
                    this.Marked2xCount = String.Format("{0} Hour(s) marked with 200% replacement", rangecount.Substituted2XCount);
                    this.InvalidCount = String.Format("{0} Invalid hour(s)", rangecount.InvalidDataCount);

                    // The percentages divide by the sum of the three range levels only, so they
                    // add up to about 100 apart from rounding. Example: 5, 12 and 3 hours give
                    // 25.0%, 60.0% and 15.0%.
                    int nDenominator = rangecount[RangeLevelCountSummary.RangeLevelEnum.Low] +
                                       rangecount[RangeLevelCountSummary.RangeLevelEnum.Mid] +
                                       rangecount[RangeLevelCountSummary.RangeLevelEnum.High];
                    // Example: an upper bound of 500 gives 100.0 and 400.0, always with one
                    // decimal place.
                    this.TwentyPercentValue = $"{0.2 * (double) rangecount.UpperBound:F1}";
                    this.EightyPercentValue = $"{0.8 * (double) rangecount.UpperBound:F1}";
                    // With no hours in any level, the division would give NaN, so placeholders are
                    // used instead.
                    if (nDenominator > 0)
                    {
                        this.LowRangePercentage = $"{Math.Round((100 * rangecount[RangeLevelCountSummary.RangeLevelEnum.Low]) / (double) nDenominator, 1):F1}%";
                        this.MidRangePercentage = $"{Math.Round((100 * rangecount[RangeLevelCountSummary.RangeLevelEnum.Mid]) / (double) nDenominator, 1):F1}%";
                        this.HighRangePercentage = $"{Math.Round((100 * rangecount[RangeLevelCountSummary.RangeLevelEnum.High]) / (double) nDenominator, 1):F1}%";
                    }
                    else
                    {
                        this.LowRangePercentage = "---";
                        this.MidRangePercentage = "---";
                        this.HighRangePercentage = "---";
                    }
                }
                else
                {
                    // IntervalCounts stays null here, so the graph shows no bars. The empty
                    // UpperBoundValue hides the 20% and 80% value labels.
                    this.LowerBoundValue = "";
                    this.TwentyPercentValue = "";
                    this.EightyPercentValue = "";
                    this.UpperBoundValue = "";
                    this.LowRangeToolTip = "";
                    this.MidRangeToolTip = "";
                    this.HighRangeToolTip = "";
                    this.OverRangeCount = "No Data Supplied";
                    this.OverMPCCount = "";
                    this.OverMECCount = "";
                    this.Marked2xCount = "";
                    this.InvalidCount = "";
                    this.LowRangePercentage = "---";
                    this.MidRangePercentage = "---";
                    this.HighRangePercentage = "---";
                }
            }
        }
    }
}
