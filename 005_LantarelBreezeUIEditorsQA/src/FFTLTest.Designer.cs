namespace Lantarel.Breeze.UI.Editors.QA
{
    public partial class FFTLTest : global::System.Windows.Forms.UserControl
    {
        internal System.Windows.Forms.GroupBox fraFFTL;
        internal System.Windows.Forms.TableLayoutPanel tlpFFTL;
        internal System.Windows.Forms.GroupBox fraSummary;
        internal System.Windows.Forms.TableLayoutPanel tlpSummary;
        internal System.Windows.Forms.TableLayoutPanel tlpSummaryTop;
        internal System.Windows.Forms.Panel pnlSummaryLeft;
        internal System.Windows.Forms.TextBox txtYear;
        internal System.Windows.Forms.TextBox txtTestNumber;
        internal System.Windows.Forms.TextBox txtUSP;
        internal System.Windows.Forms.Label lblYear;
        internal System.Windows.Forms.Label lblTestNumber;
        internal System.Windows.Forms.Label lblUSP;
        internal System.Windows.Forms.Panel pnlSummaryRight;
        internal System.Windows.Forms.ComboBox cmbTestResult;
        internal System.Windows.Forms.ComboBox cmbTestReason;
        internal System.Windows.Forms.TextBox txtQuarter;
        internal System.Windows.Forms.TextBox txtMID;
        internal System.Windows.Forms.Label lblQuarter;
        internal System.Windows.Forms.Label lblTestResult;
        internal System.Windows.Forms.Label lblTestReason;
        internal System.Windows.Forms.Label lblMID;
        internal System.Windows.Forms.Panel pnlSummaryBottom;
        internal System.Windows.Forms.TextBox txtComment;
        internal System.Windows.Forms.Label lblComment;
        internal System.Windows.Forms.GroupBox fraCheckData;
        internal System.Windows.Forms.TableLayoutPanel tlpCheckData;
        internal System.Windows.Forms.GroupBox fraExclusions;
        internal System.Windows.Forms.TableLayoutPanel tlpExclusions;
        internal System.Windows.Forms.TableLayoutPanel tlpDataTop;
        internal System.Windows.Forms.Panel pnlCoFire;
        internal System.Windows.Forms.Panel pnlRamping;
        internal System.Windows.Forms.Panel pnlLowLoad;
        internal System.Windows.Forms.Panel pnlTestBasis;
        internal System.Windows.Forms.Panel pnlAvgDiff;
        internal System.Windows.Forms.Panel pnlHoursUsed;
        internal System.Windows.Forms.Label lblCoFire;
        internal System.Windows.Forms.Label lblRamping;
        internal System.Windows.Forms.Label lblLowLoad;
        internal System.Windows.Forms.Label lblTestBasis;
        internal System.Windows.Forms.Label lblAvgDiff;
        internal System.Windows.Forms.Label lblHoursUsed;
        internal System.Windows.Forms.TextBox txtCoFire;
        internal System.Windows.Forms.TextBox txtRamping;
        internal System.Windows.Forms.TextBox txtLowLoad;
        internal System.Windows.Forms.TextBox txtError;
        internal System.Windows.Forms.TextBox txtHoursUsed;
        internal System.Windows.Forms.ComboBox cmbBasis;

        // Form overrides dispose to clean up the component list.
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is not null)
                    components.Dispose();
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
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            fraFFTL = new System.Windows.Forms.GroupBox();
            tlpFFTL = new System.Windows.Forms.TableLayoutPanel();
            fraSummary = new System.Windows.Forms.GroupBox();
            tlpSummary = new System.Windows.Forms.TableLayoutPanel();
            tlpSummaryTop = new System.Windows.Forms.TableLayoutPanel();
            pnlSummaryLeft = new System.Windows.Forms.Panel();
            txtYear = new System.Windows.Forms.TextBox();
            txtTestNumber = new System.Windows.Forms.TextBox();
            txtTestNumber.KeyUp += new System.Windows.Forms.KeyEventHandler(txtTestNumber_KeyUp);
            txtTestNumber.Validated += new global::System.EventHandler(txtTestNumber_Validated);
            txtUSP = new System.Windows.Forms.TextBox();
            lblYear = new System.Windows.Forms.Label();
            lblTestNumber = new System.Windows.Forms.Label();
            lblUSP = new System.Windows.Forms.Label();
            pnlSummaryRight = new System.Windows.Forms.Panel();
            cmbTestResult = new System.Windows.Forms.ComboBox();
            cmbTestResult.SelectedIndexChanged += new global::System.EventHandler(cmbTestResult_SelectedIndexChanged);
            cmbTestResult.Validated += new global::System.EventHandler(cmbTestResult_Validated);
            cmbTestResult.Validating += new global::System.ComponentModel.CancelEventHandler(cmbTestResult_Validating);
            cmbTestReason = new System.Windows.Forms.ComboBox();
            cmbTestReason.SelectedIndexChanged += new global::System.EventHandler(cmbTestReason_SelectedIndexChanged);
            cmbTestReason.Validated += new global::System.EventHandler(cmbTestReason_Validated);
            cmbTestReason.Validating += new global::System.ComponentModel.CancelEventHandler(cmbTestReason_Validating);
            txtQuarter = new System.Windows.Forms.TextBox();
            txtMID = new System.Windows.Forms.TextBox();
            lblQuarter = new System.Windows.Forms.Label();
            lblTestResult = new System.Windows.Forms.Label();
            lblTestReason = new System.Windows.Forms.Label();
            lblMID = new System.Windows.Forms.Label();
            pnlSummaryBottom = new System.Windows.Forms.Panel();
            txtComment = new System.Windows.Forms.TextBox();
            txtComment.KeyUp += new System.Windows.Forms.KeyEventHandler(txtComment_KeyUp);
            txtComment.Validated += new global::System.EventHandler(txtComment_Validated);
            lblComment = new System.Windows.Forms.Label();
            fraCheckData = new System.Windows.Forms.GroupBox();
            tlpCheckData = new System.Windows.Forms.TableLayoutPanel();
            fraExclusions = new System.Windows.Forms.GroupBox();
            tlpExclusions = new System.Windows.Forms.TableLayoutPanel();
            pnlCoFire = new System.Windows.Forms.Panel();
            txtCoFire = new System.Windows.Forms.TextBox();
            txtCoFire.KeyUp += new System.Windows.Forms.KeyEventHandler(txtCoFire_KeyUp);
            txtCoFire.Validated += new global::System.EventHandler(txtCoFire_Validated);
            txtCoFire.Validating += new global::System.ComponentModel.CancelEventHandler(txtCoFire_Validating);
            lblCoFire = new System.Windows.Forms.Label();
            pnlRamping = new System.Windows.Forms.Panel();
            txtRamping = new System.Windows.Forms.TextBox();
            txtRamping.KeyUp += new System.Windows.Forms.KeyEventHandler(txtRamping_KeyUp);
            txtRamping.Validated += new global::System.EventHandler(txtRamping_Validated);
            txtRamping.Validating += new global::System.ComponentModel.CancelEventHandler(txtRamping_Validating);
            lblRamping = new System.Windows.Forms.Label();
            pnlLowLoad = new System.Windows.Forms.Panel();
            txtLowLoad = new System.Windows.Forms.TextBox();
            txtLowLoad.KeyUp += new System.Windows.Forms.KeyEventHandler(txtLowLoad_KeyUp);
            txtLowLoad.Validated += new global::System.EventHandler(txtLowLoad_Validated);
            txtLowLoad.Validating += new global::System.ComponentModel.CancelEventHandler(txtLowLoad_Validating);
            lblLowLoad = new System.Windows.Forms.Label();
            tlpDataTop = new System.Windows.Forms.TableLayoutPanel();
            pnlTestBasis = new System.Windows.Forms.Panel();
            cmbBasis = new System.Windows.Forms.ComboBox();
            cmbBasis.SelectedIndexChanged += new global::System.EventHandler(cmbBasis_SelectedIndexChanged);
            cmbBasis.Validated += new global::System.EventHandler(cmbBasis_Validated);
            cmbBasis.Validating += new global::System.ComponentModel.CancelEventHandler(cmbBasis_Validating);
            lblTestBasis = new System.Windows.Forms.Label();
            pnlAvgDiff = new System.Windows.Forms.Panel();
            txtError = new System.Windows.Forms.TextBox();
            txtError.KeyUp += new System.Windows.Forms.KeyEventHandler(txtError_KeyUp);
            txtError.Validated += new global::System.EventHandler(txtError_Validated);
            txtError.Validating += new global::System.ComponentModel.CancelEventHandler(txtError_Validating);
            lblAvgDiff = new System.Windows.Forms.Label();
            pnlHoursUsed = new System.Windows.Forms.Panel();
            txtHoursUsed = new System.Windows.Forms.TextBox();
            txtHoursUsed.KeyUp += new System.Windows.Forms.KeyEventHandler(txtHoursUsed_KeyUp);
            txtHoursUsed.Validated += new global::System.EventHandler(txtHoursUsed_Validated);
            txtHoursUsed.Validating += new global::System.ComponentModel.CancelEventHandler(txtHoursUsed_Validating);
            lblHoursUsed = new System.Windows.Forms.Label();
            fraFFTL.SuspendLayout();
            tlpFFTL.SuspendLayout();
            fraSummary.SuspendLayout();
            tlpSummary.SuspendLayout();
            tlpSummaryTop.SuspendLayout();
            pnlSummaryLeft.SuspendLayout();
            pnlSummaryRight.SuspendLayout();
            pnlSummaryBottom.SuspendLayout();
            fraCheckData.SuspendLayout();
            tlpCheckData.SuspendLayout();
            fraExclusions.SuspendLayout();
            tlpExclusions.SuspendLayout();
            pnlCoFire.SuspendLayout();
            pnlRamping.SuspendLayout();
            pnlLowLoad.SuspendLayout();
            tlpDataTop.SuspendLayout();
            pnlTestBasis.SuspendLayout();
            pnlAvgDiff.SuspendLayout();
            pnlHoursUsed.SuspendLayout();
            SuspendLayout();
            // 
            // fraFFTL
            // 
            fraFFTL.Controls.Add(tlpFFTL);
            fraFFTL.Dock = System.Windows.Forms.DockStyle.Fill;
            fraFFTL.Location = new System.Drawing.Point(0, 0);
            fraFFTL.Margin = new System.Windows.Forms.Padding(0);
            fraFFTL.Name = "fraFFTL";
            fraFFTL.Padding = new System.Windows.Forms.Padding(2);
            fraFFTL.Size = new System.Drawing.Size(428, 304);
            fraFFTL.TabIndex = 0;
            fraFFTL.TabStop = false;
            // 
            // tlpFFTL
            // 
            tlpFFTL.ColumnCount = 1;
            tlpFFTL.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            tlpFFTL.Controls.Add(fraSummary, 0, 0);
            tlpFFTL.Controls.Add(fraCheckData, 0, 1);
            tlpFFTL.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpFFTL.Location = new System.Drawing.Point(2, 15);
            tlpFFTL.Margin = new System.Windows.Forms.Padding(0);
            tlpFFTL.Name = "tlpFFTL";
            tlpFFTL.Padding = new System.Windows.Forms.Padding(3);
            tlpFFTL.RowCount = 2;
            tlpFFTL.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 57.54717F));
            tlpFFTL.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.45283F));
            tlpFFTL.Size = new System.Drawing.Size(424, 287);
            tlpFFTL.TabIndex = 0;
            // 
            // fraSummary
            // 
            fraSummary.Controls.Add(tlpSummary);
            fraSummary.Dock = System.Windows.Forms.DockStyle.Fill;
            fraSummary.Location = new System.Drawing.Point(6, 3);
            fraSummary.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
            fraSummary.Name = "fraSummary";
            fraSummary.Padding = new System.Windows.Forms.Padding(2);
            fraSummary.Size = new System.Drawing.Size(412, 161);
            fraSummary.TabIndex = 2;
            fraSummary.TabStop = false;
            fraSummary.Text = "Summary";
            // 
            // tlpSummary
            // 
            tlpSummary.ColumnCount = 1;
            tlpSummary.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpSummary.Controls.Add(tlpSummaryTop, 0, 0);
            tlpSummary.Controls.Add(pnlSummaryBottom, 0, 1);
            tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpSummary.Location = new System.Drawing.Point(2, 15);
            tlpSummary.Margin = new System.Windows.Forms.Padding(0);
            tlpSummary.Name = "tlpSummary";
            tlpSummary.Padding = new System.Windows.Forms.Padding(2);
            tlpSummary.RowCount = 2;
            tlpSummary.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            tlpSummary.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpSummary.Size = new System.Drawing.Size(408, 144);
            tlpSummary.TabIndex = 0;
            // 
            // tlpSummaryTop
            // 
            tlpSummaryTop.ColumnCount = 2;
            tlpSummaryTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            tlpSummaryTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            tlpSummaryTop.Controls.Add(pnlSummaryLeft, 0, 0);
            tlpSummaryTop.Controls.Add(pnlSummaryRight, 1, 0);
            tlpSummaryTop.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpSummaryTop.Location = new System.Drawing.Point(2, 2);
            tlpSummaryTop.Margin = new System.Windows.Forms.Padding(0);
            tlpSummaryTop.Name = "tlpSummaryTop";
            tlpSummaryTop.RowCount = 1;
            tlpSummaryTop.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            tlpSummaryTop.Size = new System.Drawing.Size(404, 100);
            tlpSummaryTop.TabIndex = 0;
            // 
            // pnlSummaryLeft
            // 
            pnlSummaryLeft.Controls.Add(txtYear);
            pnlSummaryLeft.Controls.Add(txtTestNumber);
            pnlSummaryLeft.Controls.Add(txtUSP);
            pnlSummaryLeft.Controls.Add(lblYear);
            pnlSummaryLeft.Controls.Add(lblTestNumber);
            pnlSummaryLeft.Controls.Add(lblUSP);
            pnlSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryLeft.Location = new System.Drawing.Point(0, 0);
            pnlSummaryLeft.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryLeft.Name = "pnlSummaryLeft";
            pnlSummaryLeft.Size = new System.Drawing.Size(202, 100);
            pnlSummaryLeft.TabIndex = 0;
            // 
            // txtYear
            // 
            txtYear.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtYear.Location = new System.Drawing.Point(79, 74);
            txtYear.Name = "txtYear";
            txtYear.ReadOnly = true;
            txtYear.Size = new System.Drawing.Size(115, 20);
            txtYear.TabIndex = 7;
            // 
            // txtTestNumber
            // 
            txtTestNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtTestNumber.Location = new System.Drawing.Point(79, 28);
            txtTestNumber.Name = "txtTestNumber";
            txtTestNumber.Size = new System.Drawing.Size(115, 20);
            txtTestNumber.TabIndex = 6;
            // 
            // txtUSP
            // 
            txtUSP.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtUSP.Location = new System.Drawing.Point(79, 6);
            txtUSP.Name = "txtUSP";
            txtUSP.ReadOnly = true;
            txtUSP.Size = new System.Drawing.Size(115, 20);
            txtUSP.TabIndex = 5;
            // 
            // lblYear
            // 
            lblYear.AutoSize = true;
            lblYear.Location = new System.Drawing.Point(3, 77);
            lblYear.Name = "lblYear";
            lblYear.Size = new System.Drawing.Size(32, 13);
            lblYear.TabIndex = 4;
            lblYear.Text = "Year:";
            // 
            // lblTestNumber
            // 
            lblTestNumber.AutoSize = true;
            lblTestNumber.Location = new System.Drawing.Point(3, 31);
            lblTestNumber.Name = "lblTestNumber";
            lblTestNumber.Size = new System.Drawing.Size(71, 13);
            lblTestNumber.TabIndex = 2;
            lblTestNumber.Text = "Test Number:";
            // 
            // lblUSP
            // 
            lblUSP.AutoSize = true;
            lblUSP.Location = new System.Drawing.Point(3, 9);
            lblUSP.Name = "lblUSP";
            lblUSP.Size = new System.Drawing.Size(69, 13);
            lblUSP.TabIndex = 1;
            lblUSP.Text = "Unit/Pipe ID:";
            // 
            // pnlSummaryRight
            // 
            pnlSummaryRight.Controls.Add(cmbTestResult);
            pnlSummaryRight.Controls.Add(cmbTestReason);
            pnlSummaryRight.Controls.Add(txtQuarter);
            pnlSummaryRight.Controls.Add(txtMID);
            pnlSummaryRight.Controls.Add(lblQuarter);
            pnlSummaryRight.Controls.Add(lblTestResult);
            pnlSummaryRight.Controls.Add(lblTestReason);
            pnlSummaryRight.Controls.Add(lblMID);
            pnlSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryRight.Location = new System.Drawing.Point(202, 0);
            pnlSummaryRight.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryRight.Name = "pnlSummaryRight";
            pnlSummaryRight.Size = new System.Drawing.Size(202, 100);
            pnlSummaryRight.TabIndex = 1;
            // 
            // cmbTestResult
            // 
            cmbTestResult.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            cmbTestResult.FormattingEnabled = true;
            cmbTestResult.Location = new System.Drawing.Point(74, 51);
            cmbTestResult.Name = "cmbTestResult";
            cmbTestResult.Size = new System.Drawing.Size(120, 21);
            cmbTestResult.TabIndex = 7;
            // 
            // cmbTestReason
            // 
            cmbTestReason.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            cmbTestReason.FormattingEnabled = true;
            cmbTestReason.Location = new System.Drawing.Point(74, 28);
            cmbTestReason.Name = "cmbTestReason";
            cmbTestReason.Size = new System.Drawing.Size(120, 21);
            cmbTestReason.TabIndex = 6;
            // 
            // txtQuarter
            // 
            txtQuarter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtQuarter.Location = new System.Drawing.Point(74, 74);
            txtQuarter.Name = "txtQuarter";
            txtQuarter.ReadOnly = true;
            txtQuarter.Size = new System.Drawing.Size(120, 20);
            txtQuarter.TabIndex = 5;
            // 
            // txtMID
            // 
            txtMID.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtMID.Location = new System.Drawing.Point(74, 6);
            txtMID.Name = "txtMID";
            txtMID.ReadOnly = true;
            txtMID.Size = new System.Drawing.Size(120, 20);
            txtMID.TabIndex = 4;
            // 
            // lblQuarter
            // 
            lblQuarter.AutoSize = true;
            lblQuarter.Location = new System.Drawing.Point(3, 77);
            lblQuarter.Name = "lblQuarter";
            lblQuarter.Size = new System.Drawing.Size(45, 13);
            lblQuarter.TabIndex = 3;
            lblQuarter.Text = "Quarter:";
            // 
            // lblTestResult
            // 
            lblTestResult.AutoSize = true;
            lblTestResult.Location = new System.Drawing.Point(3, 54);
            lblTestResult.Name = "lblTestResult";
            lblTestResult.Size = new System.Drawing.Size(64, 13);
            lblTestResult.TabIndex = 2;
            lblTestResult.Text = "Test Result:";
            // 
            // lblTestReason
            // 
            lblTestReason.AutoSize = true;
            lblTestReason.Location = new System.Drawing.Point(3, 31);
            lblTestReason.Name = "lblTestReason";
            lblTestReason.Size = new System.Drawing.Size(71, 13);
            lblTestReason.TabIndex = 1;
            lblTestReason.Text = "Test Reason:";
            // 
            // lblMID
            // 
            lblMID.AutoSize = true;
            lblMID.Location = new System.Drawing.Point(3, 9);
            lblMID.Name = "lblMID";
            lblMID.Size = new System.Drawing.Size(58, 13);
            lblMID.TabIndex = 0;
            lblMID.Text = "System ID:";
            // 
            // pnlSummaryBottom
            // 
            pnlSummaryBottom.Controls.Add(txtComment);
            pnlSummaryBottom.Controls.Add(lblComment);
            pnlSummaryBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryBottom.Location = new System.Drawing.Point(2, 102);
            pnlSummaryBottom.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryBottom.Name = "pnlSummaryBottom";
            pnlSummaryBottom.Size = new System.Drawing.Size(404, 40);
            pnlSummaryBottom.TabIndex = 1;
            // 
            // txtComment
            // 
            txtComment.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtComment.Location = new System.Drawing.Point(63, 6);
            txtComment.MaxLength = 1000;
            txtComment.Multiline = true;
            txtComment.Name = "txtComment";
            txtComment.Size = new System.Drawing.Size(338, 31);
            txtComment.TabIndex = 1;
            // 
            // lblComment
            // 
            lblComment.AutoSize = true;
            lblComment.Location = new System.Drawing.Point(3, 9);
            lblComment.Name = "lblComment";
            lblComment.Size = new System.Drawing.Size(54, 13);
            lblComment.TabIndex = 0;
            lblComment.Text = "Comment:";
            // 
            // fraCheckData
            // 
            fraCheckData.Controls.Add(tlpCheckData);
            fraCheckData.Dock = System.Windows.Forms.DockStyle.Fill;
            fraCheckData.Location = new System.Drawing.Point(6, 167);
            fraCheckData.Name = "fraCheckData";
            fraCheckData.Size = new System.Drawing.Size(412, 114);
            fraCheckData.TabIndex = 3;
            fraCheckData.TabStop = false;
            fraCheckData.Text = "Check";
            // 
            // tlpCheckData
            // 
            tlpCheckData.ColumnCount = 1;
            tlpCheckData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpCheckData.Controls.Add(fraExclusions, 0, 1);
            tlpCheckData.Controls.Add(tlpDataTop, 0, 0);
            tlpCheckData.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpCheckData.Location = new System.Drawing.Point(3, 16);
            tlpCheckData.Name = "tlpCheckData";
            tlpCheckData.RowCount = 2;
            tlpCheckData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            tlpCheckData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpCheckData.Size = new System.Drawing.Size(406, 95);
            tlpCheckData.TabIndex = 0;
            // 
            // fraExclusions
            // 
            fraExclusions.Controls.Add(tlpExclusions);
            fraExclusions.Dock = System.Windows.Forms.DockStyle.Fill;
            fraExclusions.Location = new System.Drawing.Point(3, 35);
            fraExclusions.Name = "fraExclusions";
            fraExclusions.Size = new System.Drawing.Size(400, 57);
            fraExclusions.TabIndex = 0;
            fraExclusions.TabStop = false;
            fraExclusions.Text = "Exclusions";
            // 
            // tlpExclusions
            // 
            tlpExclusions.ColumnCount = 3;
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            tlpExclusions.Controls.Add(pnlCoFire, 0, 0);
            tlpExclusions.Controls.Add(pnlRamping, 1, 0);
            tlpExclusions.Controls.Add(pnlLowLoad, 2, 0);
            tlpExclusions.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpExclusions.Location = new System.Drawing.Point(3, 16);
            tlpExclusions.Name = "tlpExclusions";
            tlpExclusions.RowCount = 1;
            tlpExclusions.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpExclusions.Size = new System.Drawing.Size(394, 38);
            tlpExclusions.TabIndex = 2;
            // 
            // pnlCoFire
            // 
            pnlCoFire.Controls.Add(txtCoFire);
            pnlCoFire.Controls.Add(lblCoFire);
            pnlCoFire.Location = new System.Drawing.Point(0, 0);
            pnlCoFire.Margin = new System.Windows.Forms.Padding(0);
            pnlCoFire.Name = "pnlCoFire";
            pnlCoFire.Size = new System.Drawing.Size(131, 38);
            pnlCoFire.TabIndex = 0;
            // 
            // txtCoFire
            // 
            txtCoFire.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtCoFire.Location = new System.Drawing.Point(65, 5);
            txtCoFire.Name = "txtCoFire";
            txtCoFire.Size = new System.Drawing.Size(63, 20);
            txtCoFire.TabIndex = 2;
            // 
            // lblCoFire
            // 
            lblCoFire.AutoSize = true;
            lblCoFire.Location = new System.Drawing.Point(3, 8);
            lblCoFire.Name = "lblCoFire";
            lblCoFire.Size = new System.Drawing.Size(37, 13);
            lblCoFire.TabIndex = 1;
            lblCoFire.Text = "Cofire:";
            // 
            // pnlRamping
            // 
            pnlRamping.Controls.Add(txtRamping);
            pnlRamping.Controls.Add(lblRamping);
            pnlRamping.Location = new System.Drawing.Point(131, 0);
            pnlRamping.Margin = new System.Windows.Forms.Padding(0);
            pnlRamping.Name = "pnlRamping";
            pnlRamping.Size = new System.Drawing.Size(131, 38);
            pnlRamping.TabIndex = 1;
            // 
            // txtRamping
            // 
            txtRamping.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtRamping.Location = new System.Drawing.Point(65, 5);
            txtRamping.Name = "txtRamping";
            txtRamping.Size = new System.Drawing.Size(63, 20);
            txtRamping.TabIndex = 2;
            // 
            // lblRamping
            // 
            lblRamping.AutoSize = true;
            lblRamping.Location = new System.Drawing.Point(3, 8);
            lblRamping.Name = "lblRamping";
            lblRamping.Size = new System.Drawing.Size(52, 13);
            lblRamping.TabIndex = 1;
            lblRamping.Text = "Ramping:";
            // 
            // pnlLowLoad
            // 
            pnlLowLoad.Controls.Add(txtLowLoad);
            pnlLowLoad.Controls.Add(lblLowLoad);
            pnlLowLoad.Location = new System.Drawing.Point(262, 0);
            pnlLowLoad.Margin = new System.Windows.Forms.Padding(0);
            pnlLowLoad.Name = "pnlLowLoad";
            pnlLowLoad.Size = new System.Drawing.Size(132, 38);
            pnlLowLoad.TabIndex = 2;
            // 
            // txtLowLoad
            // 
            txtLowLoad.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtLowLoad.Location = new System.Drawing.Point(66, 5);
            txtLowLoad.Name = "txtLowLoad";
            txtLowLoad.Size = new System.Drawing.Size(63, 20);
            txtLowLoad.TabIndex = 2;
            // 
            // lblLowLoad
            // 
            lblLowLoad.AutoSize = true;
            lblLowLoad.Location = new System.Drawing.Point(3, 8);
            lblLowLoad.Name = "lblLowLoad";
            lblLowLoad.Size = new System.Drawing.Size(57, 13);
            lblLowLoad.TabIndex = 1;
            lblLowLoad.Text = "Low Load:";
            // 
            // tlpDataTop
            // 
            tlpDataTop.ColumnCount = 3;
            tlpDataTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33233F));
            tlpDataTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33233F));
            tlpDataTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33533F));
            tlpDataTop.Controls.Add(pnlTestBasis, 0, 0);
            tlpDataTop.Controls.Add(pnlAvgDiff, 1, 0);
            tlpDataTop.Controls.Add(pnlHoursUsed, 2, 0);
            tlpDataTop.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpDataTop.Location = new System.Drawing.Point(3, 3);
            tlpDataTop.Name = "tlpDataTop";
            tlpDataTop.RowCount = 1;
            tlpDataTop.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpDataTop.Size = new System.Drawing.Size(400, 26);
            tlpDataTop.TabIndex = 1;
            // 
            // pnlTestBasis
            // 
            pnlTestBasis.Controls.Add(cmbBasis);
            pnlTestBasis.Controls.Add(lblTestBasis);
            pnlTestBasis.Location = new System.Drawing.Point(0, 0);
            pnlTestBasis.Margin = new System.Windows.Forms.Padding(0);
            pnlTestBasis.Name = "pnlTestBasis";
            pnlTestBasis.Size = new System.Drawing.Size(133, 26);
            pnlTestBasis.TabIndex = 0;
            // 
            // cmbBasis
            // 
            cmbBasis.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            cmbBasis.FormattingEnabled = true;
            cmbBasis.Location = new System.Drawing.Point(68, 3);
            cmbBasis.Name = "cmbBasis";
            cmbBasis.Size = new System.Drawing.Size(63, 21);
            cmbBasis.TabIndex = 4;
            // 
            // lblTestBasis
            // 
            lblTestBasis.AutoSize = true;
            lblTestBasis.Location = new System.Drawing.Point(3, 7);
            lblTestBasis.Name = "lblTestBasis";
            lblTestBasis.Size = new System.Drawing.Size(59, 13);
            lblTestBasis.TabIndex = 0;
            lblTestBasis.Text = "Test Basis:";
            // 
            // pnlAvgDiff
            // 
            pnlAvgDiff.Controls.Add(txtError);
            pnlAvgDiff.Controls.Add(lblAvgDiff);
            pnlAvgDiff.Location = new System.Drawing.Point(133, 0);
            pnlAvgDiff.Margin = new System.Windows.Forms.Padding(0);
            pnlAvgDiff.Name = "pnlAvgDiff";
            pnlAvgDiff.Size = new System.Drawing.Size(133, 26);
            pnlAvgDiff.TabIndex = 1;
            // 
            // txtError
            // 
            txtError.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtError.Location = new System.Drawing.Point(66, 3);
            txtError.Name = "txtError";
            txtError.Size = new System.Drawing.Size(63, 20);
            txtError.TabIndex = 2;
            // 
            // lblAvgDiff
            // 
            lblAvgDiff.AutoSize = true;
            lblAvgDiff.Location = new System.Drawing.Point(3, 6);
            lblAvgDiff.Name = "lblAvgDiff";
            lblAvgDiff.Size = new System.Drawing.Size(59, 13);
            lblAvgDiff.TabIndex = 1;
            lblAvgDiff.Text = "Difference:";
            // 
            // pnlHoursUsed
            // 
            pnlHoursUsed.Controls.Add(txtHoursUsed);
            pnlHoursUsed.Controls.Add(lblHoursUsed);
            pnlHoursUsed.Location = new System.Drawing.Point(266, 0);
            pnlHoursUsed.Margin = new System.Windows.Forms.Padding(0);
            pnlHoursUsed.Name = "pnlHoursUsed";
            pnlHoursUsed.Size = new System.Drawing.Size(134, 26);
            pnlHoursUsed.TabIndex = 2;
            // 
            // txtHoursUsed
            // 
            txtHoursUsed.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
            txtHoursUsed.Location = new System.Drawing.Point(68, 4);
            txtHoursUsed.Name = "txtHoursUsed";
            txtHoursUsed.Size = new System.Drawing.Size(63, 20);
            txtHoursUsed.TabIndex = 2;
            // 
            // lblHoursUsed
            // 
            lblHoursUsed.AutoSize = true;
            lblHoursUsed.Location = new System.Drawing.Point(2, 7);
            lblHoursUsed.Name = "lblHoursUsed";
            lblHoursUsed.Size = new System.Drawing.Size(66, 13);
            lblHoursUsed.TabIndex = 1;
            lblHoursUsed.Text = "Hours Used:";
            // 
            // FFTLTest
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(fraFFTL);
            Name = "FFTLCheck";
            Size = new System.Drawing.Size(428, 304);
            fraFFTL.ResumeLayout(false);
            tlpFFTL.ResumeLayout(false);
            fraSummary.ResumeLayout(false);
            tlpSummary.ResumeLayout(false);
            tlpSummaryTop.ResumeLayout(false);
            pnlSummaryLeft.ResumeLayout(false);
            pnlSummaryLeft.PerformLayout();
            pnlSummaryRight.ResumeLayout(false);
            pnlSummaryRight.PerformLayout();
            pnlSummaryBottom.ResumeLayout(false);
            pnlSummaryBottom.PerformLayout();
            fraCheckData.ResumeLayout(false);
            tlpCheckData.ResumeLayout(false);
            fraExclusions.ResumeLayout(false);
            tlpExclusions.ResumeLayout(false);
            pnlCoFire.ResumeLayout(false);
            pnlCoFire.PerformLayout();
            pnlRamping.ResumeLayout(false);
            pnlRamping.PerformLayout();
            pnlLowLoad.ResumeLayout(false);
            pnlLowLoad.PerformLayout();
            tlpDataTop.ResumeLayout(false);
            pnlTestBasis.ResumeLayout(false);
            pnlTestBasis.PerformLayout();
            pnlAvgDiff.ResumeLayout(false);
            pnlAvgDiff.PerformLayout();
            pnlHoursUsed.ResumeLayout(false);
            pnlHoursUsed.PerformLayout();
            ResumeLayout(false);
        }
    }
}
