/*
 * Turns a load-level count summary into display text and shows it on a user control: percentage
 * labels across the top, a bar graph of interval counts, boundary and 30%/60% value labels along
 * the bottom, and over-maximum and below-minimum icons with tooltips. LoadEvaluationDisplayData
 * does all formatting up front. The LoadEvaluationData setter copies its strings into labels and
 * tooltips, hands the counts to the graph, stores the object, and then re-runs the resize handler
 * so the auto-sized labels are placed again. The constructor sets the graph's vertical lines at 0,
 * 30, 60 and 100 percent to match those bottom labels.
 */
using System;

using System.Windows.Forms;
using Lantarel.Breeze.QACertMain.MonitoringPlanEvaluations;
namespace Lantarel.Breeze.UI.Editors.QA
{
	public partial class UnitLoadEvaluationDisplay : UserControl
	{
		public class LoadEvaluationDisplayData
		{
			public string LowerBoundaryValue;
			public string ThirtyPercentValue;
			public string SixtyPercentValue;
			public string UpperBoundaryValue;
			public string LowLoadPercentage;
			public string LowLoadToolTip;
			public string MidLoadPercentage;
			public string MidLoadToolTip;
			public string HighLoadPercentage;
			public string HighLoadToolTip;
			public string BelowLowerToolTip;
			public string AboveUpperToolTip;
			public int[] IntervalCounts;

			public LoadEvaluationDisplayData()
			{
			}

			/// <summary>
			/// A null summary gives placeholder text and no counts. A non-empty uom is appended,
			/// after a space, only to LowerBoundaryValue.
			/// </summary>
			public LoadEvaluationDisplayData(LoadLevelCountSummary loadcount, string uom = null)
			{
				if (loadcount != null)
				{
					LowerBoundaryValue = loadcount.LowerBound.ToString();
					UpperBoundaryValue = loadcount.UpperBound.ToString();
					if (!string.IsNullOrEmpty(uom))
						LowerBoundaryValue += " " + uom;
					IntervalCounts = loadcount.DetailedIntervalCounts;
					LowLoadToolTip = $"{loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Low)} hours";
					MidLoadToolTip = $"{loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Mid)} hours";
					HighLoadToolTip = $"{loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.High)} hours";
					// An empty tooltip string is what makes the setter hide the matching warning
					// icon.
					if (loadcount.BelowLowerBoundaryCount > 0)
						BelowLowerToolTip = $"{loadcount.BelowLowerBoundaryCount} hours below lower bound, minimum value {loadcount.MinimumReportedValue}";
					else
						BelowLowerToolTip = "";
					if (loadcount.AboveUpperBoundaryCount > 0)
						AboveUpperToolTip = $"{loadcount.AboveUpperBoundaryCount} hours above upper bound, maximum value {loadcount.MaximumReportedValue}";
					else
						AboveUpperToolTip = "";
					// With LowerBound 100 and UpperBound 200, range is 100, so the 30% mark is
					// 130.0 and the 60% mark is 160.0.
					decimal range = loadcount.UpperBound - loadcount.LowerBound;
					// Only the Low, Mid and High counts are summed, so hours below or above the
					// bounds do not take part in the percentages.
					double totalcount = loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Low) + loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Mid) + loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.High);
					ThirtyPercentValue = $"{( (double)loadcount.LowerBound + (0.3 * (double)range) ):F1}";
					SixtyPercentValue = $"{( (double)loadcount.LowerBound + (0.6 * (double)range) ):F1}";
					// With counts 3, 5 and 2 the total is 10, giving "30.0% Low", "50.0% Mid" and
					// "20.0% High". Each value is rounded to one decimal and then formatted with
					// F1.
					if (totalcount > 0)
					{
						LowLoadPercentage = string.Format("{0:F1}% Low", Math.Round((double)(100 * loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Low)) / totalcount, 1));
						MidLoadPercentage = string.Format("{0:F1}% Mid", Math.Round((double)(100 * loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.Mid)) / totalcount, 1));
						HighLoadPercentage = string.Format("{0:F1}% High", Math.Round((double)(100 * loadcount.get_LoadCount(LoadLevelCountSummary.LoadLevelEnum.High)) / totalcount, 1));
					}
					else
					{
						// This overwrites any above-upper message set earlier, so the over-maximum
						// icon stays visible and now carries this text.
						AboveUpperToolTip = $"No operating data in range of operation";
						LowLoadPercentage = "--- Low";
						MidLoadPercentage = "--- Mid";
						HighLoadPercentage = "--- High";
					}
				}
				else
				{
					LowerBoundaryValue = "";
					ThirtyPercentValue = "";
					SixtyPercentValue = "";
					UpperBoundaryValue = "";
					IntervalCounts = null;
					LowLoadToolTip = "";
					MidLoadToolTip = "";
					HighLoadToolTip = "";
					BelowLowerToolTip = "";
					AboveUpperToolTip = "No Data Supplied";
					LowLoadPercentage = "--- Low";
					MidLoadPercentage = "--- Mid";
					HighLoadPercentage = "--- High";
				}
			}
		}

		private LoadEvaluationDisplayData mDisplayData = null;
		public LoadEvaluationDisplayData LoadEvaluationData
		{
			get
			{
				return mDisplayData;
			}
			set
			{
				// The value's strings are used as they are; the setter does no formatting of its
				// own.
				if (value != null)
				{
					this.ttToolTip.SetToolTip(this.lblLowLoadPercentage, value.LowLoadToolTip);
					this.ttToolTip.SetToolTip(this.lblMidLoadPercentage, value.MidLoadToolTip);
					this.ttToolTip.SetToolTip(this.lblHighLoadPercentage, value.HighLoadToolTip);
					// Each warning icon is shown only when its tooltip text is non-empty.
					if (string.IsNullOrEmpty(value.AboveUpperToolTip))
					{
						this.lblOverMax.Visible = false;
					}
					else
					{
						this.lblOverMax.Visible = true;
						this.ttToolTip.SetToolTip(this.lblOverMax, value.AboveUpperToolTip);
					}

					if (string.IsNullOrEmpty(value.BelowLowerToolTip))
					{
						this.lblBelowMin.Visible = false;
					}
					else
					{
						this.lblBelowMin.Visible = true;
						this.ttToolTip.SetToolTip(this.lblBelowMin, value.BelowLowerToolTip);
					}

					this.lblMinValue.Text = value.LowerBoundaryValue;
					this.lbl30Value.Text = value.ThirtyPercentValue;
					this.lbl60Value.Text = value.SixtyPercentValue;
					this.lblMaxValue.Text = value.UpperBoundaryValue;
					this.lblLowLoadPercentage.Text = value.LowLoadPercentage;
					this.lblMidLoadPercentage.Text = value.MidLoadPercentage;
					this.lblHighLoadPercentage.Text = value.HighLoadPercentage;
					this.grfLoads.SetBarValues(value.IntervalCounts);
				}
				else
				{
					// A null value resets the controls directly to the same placeholders that a
					// null summary would produce, with the over-maximum icon showing "No Data
					// Supplied".
					this.ttToolTip.SetToolTip(this.lblLowLoadPercentage, null);
					this.ttToolTip.SetToolTip(this.lblMidLoadPercentage, null);
					this.ttToolTip.SetToolTip(this.lblHighLoadPercentage, null);
					this.lblOverMax.Visible = true;
					this.ttToolTip.SetToolTip(this.lblOverMax, "No Data Supplied");
					this.lblBelowMin.Visible = false;
					this.ttToolTip.SetToolTip(this.lblBelowMin, null);
					this.lblMinValue.Text = "";
					this.lbl30Value.Text = "";
					this.lbl60Value.Text = "";
					this.lblMaxValue.Text = "";
					this.lblLowLoadPercentage.Text = "--- Low";
					this.lblMidLoadPercentage.Text = "--- Mid";
					this.lblHighLoadPercentage.Text = "--- High";
					this.grfLoads.SetBarValues(null);
				}
				// The value is stored before the resize call. That call is needed because the
				// auto-sized labels may have changed width with their new text, and the centred
				// positions must be worked out again.
				mDisplayData = value;
				LoadEvaluation_Resize(this, new EventArgs());
			}
		}

		public UnitLoadEvaluationDisplay()
		{
			InitializeComponent();
			// These percentages line up with the positions of lbl30 and lbl60 that the resize
			// handler computes.
			double[] arr = { 0.0, 30.0, 60.0, 100.0 };
			this.grfLoads.SetVLinePercentages(arr);
			// Null bar values start the graph in the same state the setter gives it for a null
			// data set.
			this.grfLoads.SetBarValues(null);
		}

		/// <summary>
		/// Centres the 30% and 60% labels on those fractions of the width inside Padding,
		/// right-aligns the maximum labels, and puts each row at the Top of lblMin or lblMinValue.
		/// For example, with width 447, no padding and lbl30 width 27, 0.3*447 - 13.5 = 120.6,
		/// which rounds to Left 121, and lblMax Left becomes 447 - 51 = 396.
		/// </summary>
		private void LoadEvaluation_Resize(object sender, EventArgs e)
		{
			Padding pad = this.Padding;
			int rightpad = pad.Right;
			pad = this.Padding;
			int leftpad = pad.Left;
			int usedwidth = this.Width;
			this.lbl30.Top = this.lblMin.Top;
			this.lbl30.Left = (int)(Math.Round(0.3 * (double)(usedwidth - rightpad - leftpad) - this.lbl30.Width / 2.0) + leftpad);
			this.lbl30Value.Top = this.lblMinValue.Top;
			this.lbl30Value.Left = (int)(Math.Round(0.3 * (double)(usedwidth - rightpad - leftpad) - this.lbl30Value.Width / 2.0) + leftpad);
			this.lbl60.Top = this.lblMin.Top;
			this.lbl60.Left = (int)(Math.Round(0.6 * (double)(usedwidth - rightpad - leftpad) - this.lbl60.Width / 2.0) + leftpad);
			this.lbl60Value.Top = this.lblMinValue.Top;
			this.lbl60Value.Left = (int)(Math.Round(0.6 * (double)(usedwidth - rightpad - leftpad) - this.lbl60Value.Width / 2.0) + leftpad);
			this.lblMax.Top = lblMin.Top;
			this.lblMax.Left = usedwidth - this.lblMax.Width - rightpad;
			this.lblMaxValue.Top = this.lblMinValue.Top;
			this.lblMaxValue.Left = usedwidth - this.lblMaxValue.Width - rightpad;
		}
	}
}
