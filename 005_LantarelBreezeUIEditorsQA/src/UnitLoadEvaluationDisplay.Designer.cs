namespace Lantarel.Breeze.UI.Editors.QA
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class UnitLoadEvaluationDisplay : global::System.Windows.Forms.UserControl
	{
		//UserControl overrides dispose to clean up the component list.
		[global::System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		//Required by the Windows Form Designer
		private global::System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new global::System.ComponentModel.Container();
			var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(UnitLoadEvaluationDisplay));
			this.tlpPercentageLayout = new global::System.Windows.Forms.TableLayoutPanel();
			this.lblHighLoadPercentage = new global::System.Windows.Forms.Label();
			this.lblMidLoadPercentage = new global::System.Windows.Forms.Label();
			this.lblLowLoadPercentage = new global::System.Windows.Forms.Label();
			this.lblMin = new global::System.Windows.Forms.Label();
			this.lblMax = new global::System.Windows.Forms.Label();
			this.lbl30 = new global::System.Windows.Forms.Label();
			this.lbl60 = new global::System.Windows.Forms.Label();
			this.lblMinValue = new global::System.Windows.Forms.Label();
			this.lblMaxValue = new global::System.Windows.Forms.Label();
			this.lbl30Value = new global::System.Windows.Forms.Label();
			this.lbl60Value = new global::System.Windows.Forms.Label();
			this.lblOverMax = new global::System.Windows.Forms.Label();
			this.lblBelowMin = new global::System.Windows.Forms.Label();
			this.grfLoads = new global::Lantarel.Breeze.UI.Editors.QA.EvaluationBarGraph();
			this.ttToolTip = new global::System.Windows.Forms.ToolTip(this.components);
			this.tlpPercentageLayout.SuspendLayout();
			this.SuspendLayout();
			//
			//tlpPercentageLayout
			//
			this.tlpPercentageLayout.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
			this.tlpPercentageLayout.ColumnCount = 3;
			this.tlpPercentageLayout.ColumnStyles.Add(new global::System.Windows.Forms.ColumnStyle(global::System.Windows.Forms.SizeType.Percent, 30f));
			this.tlpPercentageLayout.ColumnStyles.Add(new global::System.Windows.Forms.ColumnStyle(global::System.Windows.Forms.SizeType.Percent, 30f));
			this.tlpPercentageLayout.ColumnStyles.Add(new global::System.Windows.Forms.ColumnStyle(global::System.Windows.Forms.SizeType.Percent, 40f));
			this.tlpPercentageLayout.Controls.Add(this.lblHighLoadPercentage, 2, 0);
			this.tlpPercentageLayout.Controls.Add(this.lblMidLoadPercentage, 1, 0);
			this.tlpPercentageLayout.Controls.Add(this.lblLowLoadPercentage, 0, 0);
			this.tlpPercentageLayout.Location = new global::System.Drawing.Point(0, 0);
			this.tlpPercentageLayout.Margin = new global::System.Windows.Forms.Padding(0);
			this.tlpPercentageLayout.Name = "tlpPercentageLayout";
			this.tlpPercentageLayout.RowCount = 1;
			this.tlpPercentageLayout.RowStyles.Add(new global::System.Windows.Forms.RowStyle(global::System.Windows.Forms.SizeType.Percent, 100f));
			this.tlpPercentageLayout.Size = new global::System.Drawing.Size(447, 13);
			this.tlpPercentageLayout.TabIndex = 0;
			//
			//lblHighLoadPercentage
			//
			this.lblHighLoadPercentage.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.lblHighLoadPercentage.Location = new global::System.Drawing.Point(268, 0);
			this.lblHighLoadPercentage.Margin = new global::System.Windows.Forms.Padding(0);
			this.lblHighLoadPercentage.Name = "lblHighLoadPercentage";
			this.lblHighLoadPercentage.Size = new global::System.Drawing.Size(179, 13);
			this.lblHighLoadPercentage.TabIndex = 2;
			this.lblHighLoadPercentage.Text = "000.0% High Op Load";
			this.lblHighLoadPercentage.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lblMidLoadPercentage
			//
			this.lblMidLoadPercentage.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.lblMidLoadPercentage.Location = new global::System.Drawing.Point(134, 0);
			this.lblMidLoadPercentage.Margin = new global::System.Windows.Forms.Padding(0);
			this.lblMidLoadPercentage.Name = "lblMidLoadPercentage";
			this.lblMidLoadPercentage.Size = new global::System.Drawing.Size(134, 13);
			this.lblMidLoadPercentage.TabIndex = 1;
			this.lblMidLoadPercentage.Text = "000.0% Mid Op Load";
			this.lblMidLoadPercentage.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lblLowLoadPercentage
			//
			this.lblLowLoadPercentage.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.lblLowLoadPercentage.Location = new global::System.Drawing.Point(0, 0);
			this.lblLowLoadPercentage.Margin = new global::System.Windows.Forms.Padding(0);
			this.lblLowLoadPercentage.Name = "lblLowLoadPercentage";
			this.lblLowLoadPercentage.Size = new global::System.Drawing.Size(134, 13);
			this.lblLowLoadPercentage.TabIndex = 0;
			this.lblLowLoadPercentage.Text = "000.0% Low Op Load";
			this.lblLowLoadPercentage.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lblMin
			//
			this.lblMin.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left;
			this.lblMin.AutoSize = true;
			this.lblMin.Location = new global::System.Drawing.Point(0, 335);
			this.lblMin.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lblMin.Name = "lblMin";
			this.lblMin.Size = new global::System.Drawing.Size(48, 13);
			this.lblMin.TabIndex = 2;
			this.lblMin.Text = "Minimum";
			//
			//lblMax
			//
			this.lblMax.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
			this.lblMax.AutoSize = true;
			this.lblMax.Location = new global::System.Drawing.Point(396, 335);
			this.lblMax.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lblMax.Name = "lblMax";
			this.lblMax.Size = new global::System.Drawing.Size(51, 13);
			this.lblMax.TabIndex = 3;
			this.lblMax.Text = "Maximum";
			this.lblMax.TextAlign = global::System.Drawing.ContentAlignment.TopRight;
			//
			//lbl30
			//
			this.lbl30.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom;
			this.lbl30.AutoSize = true;
			this.lbl30.Location = new global::System.Drawing.Point(125, 335);
			this.lbl30.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lbl30.Name = "lbl30";
			this.lbl30.Size = new global::System.Drawing.Size(27, 13);
			this.lbl30.TabIndex = 4;
			this.lbl30.Text = "30%";
			this.lbl30.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lbl60
			//
			this.lbl60.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom;
			this.lbl60.AutoSize = true;
			this.lbl60.Location = new global::System.Drawing.Point(266, 335);
			this.lbl60.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lbl60.Name = "lbl60";
			this.lbl60.Size = new global::System.Drawing.Size(27, 13);
			this.lbl60.TabIndex = 5;
			this.lbl60.Text = "60%";
			this.lbl60.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lblMinValue
			//
			this.lblMinValue.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left;
			this.lblMinValue.AutoSize = true;
			this.lblMinValue.Location = new global::System.Drawing.Point(0, 319);
			this.lblMinValue.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lblMinValue.Name = "lblMinValue";
			this.lblMinValue.Size = new global::System.Drawing.Size(46, 13);
			this.lblMinValue.TabIndex = 6;
			this.lblMinValue.Text = "00000.0";
			//
			//lblMaxValue
			//
			this.lblMaxValue.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
			this.lblMaxValue.AutoSize = true;
			this.lblMaxValue.Location = new global::System.Drawing.Point(401, 319);
			this.lblMaxValue.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lblMaxValue.Name = "lblMaxValue";
			this.lblMaxValue.Size = new global::System.Drawing.Size(46, 13);
			this.lblMaxValue.TabIndex = 7;
			this.lblMaxValue.Text = "00000.0";
			this.lblMaxValue.TextAlign = global::System.Drawing.ContentAlignment.TopRight;
			//
			//lbl30Value
			//
			this.lbl30Value.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom;
			this.lbl30Value.AutoSize = true;
			this.lbl30Value.Location = new global::System.Drawing.Point(125, 319);
			this.lbl30Value.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lbl30Value.Name = "lbl30Value";
			this.lbl30Value.Size = new global::System.Drawing.Size(46, 13);
			this.lbl30Value.TabIndex = 8;
			this.lbl30Value.Text = "00000.0";
			this.lbl30Value.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lbl60Value
			//
			this.lbl60Value.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom;
			this.lbl60Value.AutoSize = true;
			this.lbl60Value.Location = new global::System.Drawing.Point(266, 319);
			this.lbl60Value.Margin = new global::System.Windows.Forms.Padding(0, 3, 0, 0);
			this.lbl60Value.Name = "lbl60Value";
			this.lbl60Value.Size = new global::System.Drawing.Size(46, 13);
			this.lbl60Value.TabIndex = 9;
			this.lbl60Value.Text = "00000.0";
			this.lbl60Value.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
			//
			//lblOverMax
			//
			this.lblOverMax.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
			this.lblOverMax.Image = (global::System.Drawing.Image)resources.GetObject("lblOverMax.Image");
			this.lblOverMax.Location = new global::System.Drawing.Point(428, 348);
			this.lblOverMax.Name = "lblOverMax";
			this.lblOverMax.Size = new global::System.Drawing.Size(16, 16);
			this.lblOverMax.TabIndex = 11;
			//
			//lblBelowMin
			//
			this.lblBelowMin.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left;
			this.lblBelowMin.Image = (global::System.Drawing.Image)resources.GetObject("lblBelowMin.Image");
			this.lblBelowMin.Location = new global::System.Drawing.Point(3, 348);
			this.lblBelowMin.Name = "lblBelowMin";
			this.lblBelowMin.Size = new global::System.Drawing.Size(16, 16);
			this.lblBelowMin.TabIndex = 10;
			//
			//grfLoads
			//
			this.grfLoads.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
			this.grfLoads.Location = new global::System.Drawing.Point(0, 22);
			this.grfLoads.Margin = new global::System.Windows.Forms.Padding(0);
			this.grfLoads.Name = "grfLoads";
			this.grfLoads.Size = new global::System.Drawing.Size(447, 294);
			this.grfLoads.TabIndex = 1;
			//
			//LoadEvaluation
			//
			this.AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.lblOverMax);
			this.Controls.Add(this.lblBelowMin);
			this.Controls.Add(this.lbl60Value);
			this.Controls.Add(this.lbl30Value);
			this.Controls.Add(this.lblMaxValue);
			this.Controls.Add(this.lblMinValue);
			this.Controls.Add(this.lbl60);
			this.Controls.Add(this.lbl30);
			this.Controls.Add(this.lblMax);
			this.Controls.Add(this.lblMin);
			this.Controls.Add(this.grfLoads);
			this.Controls.Add(this.tlpPercentageLayout);
			this.Name = "LoadEvaluation";
			this.Size = new global::System.Drawing.Size(447, 364);
			this.tlpPercentageLayout.ResumeLayout(false);
			this.Resize += new global::System.EventHandler(LoadEvaluation_Resize);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		internal global::System.Windows.Forms.TableLayoutPanel tlpPercentageLayout;
		internal global::System.Windows.Forms.Label lblLowLoadPercentage;
		internal global::System.Windows.Forms.Label lblHighLoadPercentage;
		internal global::System.Windows.Forms.Label lblMidLoadPercentage;
		internal global::Lantarel.Breeze.UI.Editors.QA.EvaluationBarGraph grfLoads;
		internal global::System.Windows.Forms.Label lblMin;
		internal global::System.Windows.Forms.Label lblMax;
		internal global::System.Windows.Forms.Label lbl30;
		internal global::System.Windows.Forms.Label lbl60;
		internal global::System.Windows.Forms.Label lblMinValue;
		internal global::System.Windows.Forms.Label lblMaxValue;
		internal global::System.Windows.Forms.Label lbl30Value;
		internal global::System.Windows.Forms.Label lbl60Value;
		internal global::System.Windows.Forms.Label lblOverMax;
		internal global::System.Windows.Forms.Label lblBelowMin;
		internal global::System.Windows.Forms.ToolTip ttToolTip;
	}
}
