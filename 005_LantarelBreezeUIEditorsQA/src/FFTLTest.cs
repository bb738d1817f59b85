/*
 * Binds a fuel flow-to-load test summary to the controls built in InitializeComponent and writes
 * user edits back into it. A summary arrives through Setup or QATestSummaryData and is dropped
 * unless its type is FFTLC. DisplayTestData then copies the summary and its first
 * FuelFlowToLoadTestData record into the fields. Each editable field commits through its Validated
 * handler, which compares the text with the stored value and writes only on a difference, setting
 * the edited flag and raising DataEdited. Validating handlers run first on focus loss and cancel
 * it for bad text. Pressing Return in a text box runs the same steps without leaving it, and combo
 * selection changes call Validated directly. Every Validated handler does nothing while
 * mtsdTestData is null.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Common.General;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantarel.Breeze.UI.Editors.QA
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class FFTLTest : UserControl, IQATestDataView
    {
        /// <summary>
        /// Carries plain EventArgs that name no field. The sender is this control for combo, test
        /// number and comment edits, but the text box itself for the five numeric fields, because
        /// those handlers forward their own sender.
        /// </summary>
        public event IQATestDataView.DataEditedEventHandler DataEdited;

        /// <summary>
        /// With no summary loaded this returns false. Otherwise it re-reads the type code of the
        /// loaded summary rather than trusting the earlier checks in Setup and the setter.
        /// </summary>
        public bool CheckQATestType()
        {
            if (mtsdTestData is not null)
            {
                return mtsdTestData.TestTypeCode == TestTypeCodeType.FFTLC;
            }
            else
            {
                return false;
            }
        }

        #region Properties

        /// <summary>
        /// Gets whether the current test summary has been edited.
        /// </summary>
        /// <returns>True if the current test summary has been edited.</returns>
        [Browsable(false)]
        public bool HasBeenEdited
        {
            // Set by every Validated handler that writes a change. It is cleared only when Setup
            // or the QATestSummaryData setter loads a summary.
            get
            {
                return mblnEdited;
            }
        }

        /// <summary>
        /// Gets or sets the monitoring plan in which to find the available test data information.
        /// </summary>
        [Browsable(false)]
        public MonitoringPlan MonitorPlan
        {
            get
            {
                return mmpMonPlan;
            }
            set
            {
                // Storing the plan refreshes the display but leaves the edited flag as it was,
                // unlike the summary setter and Setup.
                mmpMonPlan = value;
                DisplayTestData();
            }
        }

        /// <summary>
        /// Gets or sets the test summary data this control is displaying.
        /// </summary>
        [Browsable(false)]
        public TestSummary QATestSummaryData
        {
            get
            {
                return mtsdTestData;
            }
            set
            {
                // A summary of any other type is reported and dropped instead of throwing, so the
                // control then shows blank fields. Null passes this test and also blanks the view.
                if (value is not null && value.TestTypeCode != TestTypeCodeType.FFTLC)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0037", string.Format("Attempting to use a Fuel Flow-to-Load Test control for a non-FFTL test (test type '{0}')", value.TestTypeCode));
                    mtsdTestData = null;
                }
                else
                {
                    mtsdTestData = value;
                }
                // Disabling the outer frame also disables every control inside it, so nothing can
                // be edited while no summary is loaded.
                fraFFTL.Enabled = mtsdTestData is not null;
                DisplayTestData();
                // This is cleared after DisplayTestData, so a freshly loaded summary starts out
                // unedited even though filling the combo boxes can raise their selection handlers.
                mblnEdited = false;
            }
        }

        /// <summary>
        /// Gets the Test Type supported by this control.
        /// </summary>
        public TestTypeCodeType QATestType
        {
            // Fixed value that does not depend on the loaded summary.
            get
            {
                return TestTypeCodeType.FFTLC;
            }
        }

        /// <summary>
        /// Gets or sets whether the form is read-only.
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return mblnReadOnly;
            }
            set
            {
                // Applied only when the value changes. Combo boxes are disabled because ComboBox
                // has no ReadOnly property, while text boxes stay focusable but refuse typing. The
                // unit, system, year and quarter boxes are already read-only from
                // InitializeComponent and are left alone here.
                if (value != mblnReadOnly)
                {
                    mblnReadOnly = value;
                    cmbTestReason.Enabled = !mblnReadOnly;
                    cmbTestResult.Enabled = !mblnReadOnly;
                    cmbBasis.Enabled = !mblnReadOnly;
                    txtTestNumber.ReadOnly = mblnReadOnly;
                    txtComment.ReadOnly = mblnReadOnly;
                    txtError.ReadOnly = mblnReadOnly;
                    txtHoursUsed.ReadOnly = mblnReadOnly;
                    txtCoFire.ReadOnly = mblnReadOnly;
                    txtRamping.ReadOnly = mblnReadOnly;
                    txtLowLoad.ReadOnly = mblnReadOnly;
                }
            }
        }
        #endregion

        #region Private Variables
        /// <summary>
        /// The summary being edited. It is null when none is loaded or when the last one offered
        /// was of the wrong type. Every Validated handler writes straight into this object or into
        /// its first check record.
        /// </summary>
        private TestSummary mtsdTestData;
        private TestSummary mtsdOriginalData;
        private MonitoringPlan mmpMonPlan;
        private IMonitoringSystem msysSystem;
        private bool mblnEdited;
        private bool mblnReadOnly;
        #endregion

        /// <summary>
        /// Invoked externally to replace the current test summary data with the provided test summary data.
        /// </summary>
        /// <param name="tsdTestSummaryData">The new test summary data to use.</param>
        public void Setup(TestSummary tsdTestSummaryData, MonitoringPlan mpMonitoringPlan)
        {
            // Uses the same type check as the QATestSummaryData setter, under its own message
            // code. The plan is stored whether or not the summary is accepted, and one
            // DisplayTestData call refreshes the view for both.
            if (tsdTestSummaryData is not null && tsdTestSummaryData.TestTypeCode != TestTypeCodeType.FFTLC)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0038", string.Format("Attempting to use a Fuel Flow-to-Load Test control for a non-FFTL test (test type '{0}')", tsdTestSummaryData.TestTypeCode));
                mtsdTestData = null;
            }
            else
            {
                mtsdTestData = tsdTestSummaryData;
            }
            mmpMonPlan = mpMonitoringPlan;
            DisplayTestData();
            mblnEdited = false;
        }

        public FFTLTest()
        {
            // InitializeComponent must run first because it creates the combo boxes that
            // InitializeComboBoxes fills and hooks up their handlers.
            InitializeComponent();
            InitializeComboBoxes();
        }

        #region Private Methods
        /// <summary>
        /// Fills the three drop-downs with enum member names, so each item's text can be parsed
        /// back with Enum.Parse in the Validated handlers. The reason list keeps three members, the
        /// result list five, and the basis list every member except NONE. Items appear in the order
        /// Enum.GetNames returns them.
        /// </summary>
        private void InitializeComboBoxes()
        {
            string[] aryNames;
            int iCounter;

            // Create all possible Reasons for the Test
            cmbTestReason.Items.Clear();
            aryNames = Enum.GetNames(typeof(TestReasonCodeType));
            for (iCounter = 0; iCounter <= aryNames.Length - 1; iCounter++)
            {
                var strEnum = aryNames[iCounter];
                // Enum.Parse returns a boxed enum value. Conversions.ToInteger turns it into its
                // number so it can be cast back to the typed enum for the switch.
                var tReason = (TestReasonCodeType)Conversions.ToInteger(Enum.Parse(typeof(TestReasonCodeType), strEnum));
                switch (tReason)
                {
                    case TestReasonCodeType.RATA:
                    case TestReasonCodeType.RECERTIFICATION:
                    case TestReasonCodeType.ONBOARD:
                        cmbTestReason.Items.Add(strEnum);
                        break;
                }
            }

            // Create allowable Test Results
            cmbTestResult.Items.Clear();
            aryNames = Enum.GetNames(typeof(TestSummaryTestResultCodeType));
            for (iCounter = 0; iCounter <= aryNames.Length - 1; iCounter++)
            {
                var strEnum = aryNames[iCounter];
                var tResult = (TestSummaryTestResultCodeType)Conversions.ToInteger(Enum.Parse(typeof(TestSummaryTestResultCodeType), strEnum));
                switch (tResult)
                {
                    case TestSummaryTestResultCodeType.ABORTED:
                    case TestSummaryTestResultCodeType.PASSED:
                    case TestSummaryTestResultCodeType.PASSEDWITHFLAGS:
                    case TestSummaryTestResultCodeType.FAILED:
                    case TestSummaryTestResultCodeType.INCONCLUSIVE:
                        cmbTestResult.Items.Add(strEnum);
                        break;
                }
            }

            // Create all possible Test Basis values
            cmbBasis.Items.Clear();
            aryNames = Enum.GetNames(typeof(TestBasisCodeType));
            for (iCounter = 0; iCounter <= aryNames.Length - 1; iCounter++)
            {
                var strEnum = aryNames[iCounter];
                // The comparison is on integer values, so only the NONE member is left out, and
                // any other member becomes an item.
                if (Conversions.ToInteger(Enum.Parse(typeof(TestBasisCodeType), strEnum)) != (int)(TestBasisCodeType.NONE))
                    cmbBasis.Items.Add(strEnum);
            }
        }

        /// <summary>
        /// Copies the loaded summary into every field, or blanks every field when none is loaded. A
        /// NONE code shows as empty combo text. When the summary has no FuelFlowToLoadTestData
        /// entry, the six check fields are blanked, because the handlers only ever edit entry 0.
        /// </summary>
        private void DisplayTestData()
        {
            if (mtsdTestData is not null)
            {
                // Display the Unit/Pipe ID.
                txtUSP.Text = mtsdTestData.UnitId;
                txtMID.Text = mtsdTestData.MonitoringSystemId;

                txtTestNumber.Text = mtsdTestData.TestNumber;

                if (mtsdTestData.TestReasonCode != TestReasonCodeType.NONE)
                {
                    cmbTestReason.Text = Enum.GetName(typeof(TestReasonCodeType), mtsdTestData.TestReasonCode);
                }
                else
                {
                    cmbTestReason.Text = "";
                }

                if (mtsdTestData.TestResultCode != TestSummaryTestResultCodeType.NONE)
                {
                    cmbTestResult.Text = Enum.GetName(typeof(TestSummaryTestResultCodeType), mtsdTestData.TestResultCode);
                }
                else
                {
                    cmbTestResult.Text = "";
                }

                // Year and quarter are for display only; their boxes are read-only and no handler
                // writes them back.
                txtYear.Text = mtsdTestData.Year.ToString();
                txtQuarter.Text = mtsdTestData.Quarter.ToString();

                txtComment.Text = mtsdTestData.TestComment;

                FuelFlowToLoadCheck fcTestData = null;

                // Only the first check record is shown. Any further entries are neither displayed
                // nor edited by this control.
                if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
                {
                    fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
                }

                if (fcTestData is not null)
                {
                    // An unset nullable renders as empty text, so a missing difference or hour
                    // count shows a blank box rather than zero.
                    txtError.Text = fcTestData.AverageDifference.ToString();

                    if (fcTestData.TestBasisCode != TestBasisCodeType.NONE)
                    {
                        // ToString on the enum gives its member name, which matches the item text
                        // added by InitializeComboBoxes.
                        cmbBasis.Text = fcTestData.TestBasisCode.ToString();
                    }
                    else
                    {
                        cmbBasis.Text = "";
                    }

                    txtHoursUsed.Text = fcTestData.NumberOfHoursUsed.ToString();
                    txtCoFire.Text = fcTestData.NumberOfHoursExcludedCofiring.ToString();
                    txtRamping.Text = fcTestData.NumberOfHoursExcludedRamping.ToString();
                    txtLowLoad.Text = fcTestData.NumberOfHoursExcludedLowRange.ToString();
                }
                else
                {
                    txtError.Text = "";
                    cmbBasis.Text = "";
                    txtHoursUsed.Text = "";
                    txtCoFire.Text = "";
                    txtRamping.Text = "";
                    txtLowLoad.Text = "";
                }
                fcTestData = null;
            }
            else
            {
                txtUSP.Text = "";
                txtMID.Text = "";

                txtTestNumber.Text = "";

                cmbTestReason.Text = "";

                cmbTestResult.Text = "";

                txtYear.Text = "";
                txtQuarter.Text = "";

                txtComment.Text = "";

                txtError.Text = "";
                cmbBasis.Text = "";
                txtHoursUsed.Text = "";
                txtCoFire.Text = "";
                txtRamping.Text = "";
                txtLowLoad.Text = "";
            }
        }
        #endregion

        /// <summary>
        /// Commits a drop-down pick at once instead of waiting for focus to leave. Validating is
        /// skipped, but any picked item is already a defined name.
        /// </summary>
        private void cmbBasis_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            cmbBasis_Validated(this, new EventArgs());
        }

        /// <summary>
        /// Writes the basis into check record 0 only, and does nothing when there is no summary or
        /// no record. Empty or undefined text counts as NONE. Example: with X stored, picking X
        /// again gives no write and no event. With NONE stored, picking X stores X and raises
        /// DataEdited. With X stored, clearing the box stores NONE.
        /// </summary>
        private void cmbBasis_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                bool blnChanged = false;

                TestBasisCodeType btcChosenCode;

                if (!string.IsNullOrEmpty(cmbBasis.Text) && Enum.IsDefined(typeof(TestBasisCodeType), cmbBasis.Text))
                {
                    btcChosenCode = (TestBasisCodeType)Conversions.ToInteger(Enum.Parse(typeof(TestBasisCodeType), cmbBasis.Text));

                    if (fcTestData.TestBasisCode != TestBasisCodeType.NONE)
                    {
                        blnChanged = fcTestData.TestBasisCode != btcChosenCode;
                    }
                    else
                    {
                        blnChanged = true;
                    }
                }
                else
                {
                    btcChosenCode = TestBasisCodeType.NONE;

                    blnChanged = fcTestData.TestBasisCode != btcChosenCode;
                }

                if (blnChanged)
                {
                    fcTestData.TestBasisCode = btcChosenCode;
                    mblnEdited = true;
                    // Copying the delegate to a local before the null test means a listener
                    // removed in between cannot leave a null delegate to invoke.
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(this, new EventArgs());
                    }
                }
            }

        }

        /// <summary>
        /// Keeps focus in the box while it holds non-empty text that is not an exact,
        /// case-sensitive enum member name. Empty text passes and is later stored as NONE. A name
        /// defined in the enum passes even if it is not one of the listed items.
        /// </summary>
        private void cmbBasis_Validating(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbBasis.Text) && !Enum.IsDefined(typeof(TestBasisCodeType), cmbBasis.Text))
            {
                Interaction.MsgBox(string.Format("{0} is not a valid test basis.", cmbBasis.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Same immediate commit as for the basis box.
        /// </summary>
        private void cmbTestReason_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            cmbTestReason_Validated(this, new EventArgs());
        }

        /// <summary>
        /// Writes onto the summary itself rather than a check record, so it still works when
        /// FuelFlowToLoadTestData is empty. It follows the same rule as the basis handler: empty or
        /// undefined text means NONE, and a change from NONE to any parsed code always counts as an
        /// edit.
        /// </summary>
        private void cmbTestReason_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            bool blnChanged = false;

            TestReasonCodeType trcChosenCode;

            if (!string.IsNullOrEmpty(cmbTestReason.Text) && Enum.IsDefined(typeof(TestReasonCodeType), cmbTestReason.Text))
            {
                trcChosenCode = (TestReasonCodeType)Conversions.ToInteger(Enum.Parse(typeof(TestReasonCodeType), cmbTestReason.Text));

                if (mtsdTestData.TestReasonCode != TestReasonCodeType.NONE)
                {
                    blnChanged = mtsdTestData.TestReasonCode != trcChosenCode;
                }
                else
                {
                    blnChanged = true;
                }
            }
            else
            {
                trcChosenCode = TestReasonCodeType.NONE;

                blnChanged = mtsdTestData.TestReasonCode != trcChosenCode;
            }

            if (blnChanged)
            {
                mtsdTestData.TestReasonCode = trcChosenCode;
                mblnEdited = true;
                var withEventHandler = DataEdited;
                if (withEventHandler is not null)
                {
                    withEventHandler(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same exact-name check as for the basis box, with its own message text.
        /// </summary>
        private void cmbTestReason_Validating(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbTestReason.Text) && !Enum.IsDefined(typeof(TestReasonCodeType), cmbTestReason.Text))
            {
                Interaction.MsgBox(string.Format("{0} is not a valid test reason.", cmbTestReason.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        private void cmbTestResult_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            cmbTestResult_Validated(this, new EventArgs());
        }

        /// <summary>
        /// Mirrors the reason handler for the result code. Example: with PASSED stored, selecting
        /// FAILED makes the codes differ, so FAILED is stored, the edited flag is set and
        /// DataEdited is raised.
        /// </summary>
        private void cmbTestResult_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            bool blnChanged = false;

            TestSummaryTestResultCodeType trcChosenCode;

            if (!string.IsNullOrEmpty(cmbTestResult.Text) && Enum.IsDefined(typeof(TestSummaryTestResultCodeType), cmbTestResult.Text))
            {
                trcChosenCode = (TestSummaryTestResultCodeType)Conversions.ToInteger(Enum.Parse(typeof(TestSummaryTestResultCodeType), cmbTestResult.Text));

                if (mtsdTestData.TestResultCode != TestSummaryTestResultCodeType.NONE)
                {
                    blnChanged = mtsdTestData.TestResultCode != trcChosenCode;
                }
                else
                {
                    blnChanged = true;
                }
            }
            else
            {
                trcChosenCode = TestSummaryTestResultCodeType.NONE;

                blnChanged = mtsdTestData.TestResultCode != trcChosenCode;
            }

            if (blnChanged)
            {
                mtsdTestData.TestResultCode = trcChosenCode;
                mblnEdited = true;
                var withEventHandler = DataEdited;
                if (withEventHandler is not null)
                {
                    withEventHandler(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same exact-name check for the result box. Empty text is allowed and is later stored as
        /// NONE.
        /// </summary>
        private void cmbTestResult_Validating(object sender, CancelEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbTestResult.Text) && !Enum.IsDefined(typeof(TestSummaryTestResultCodeType), cmbTestResult.Text))
            {
                Interaction.MsgBox(string.Format("{0} is not a valid test result.", cmbTestResult.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Return commits the text without leaving the box. This field has no Validating handler,
        /// so any text is accepted.
        /// </summary>
        private void txtTestNumber_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtTestNumber_Validated(sender, new EventArgs());
            }
        }

        private void txtTestNumber_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is not null)
            {
                // Null and empty compare as equal, so an empty box over a summary with no test
                // number is not an edit. An empty box over a set number stores an empty string,
                // not null.
                if ((mtsdTestData.TestNumber ?? "") != (txtTestNumber.Text ?? ""))
                {
                    mtsdTestData.TestNumber = txtTestNumber.Text;
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(this, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Same Return commit as for the test number. The comment also has no Validating step;
        /// InitializeComponent caps it at 1000 characters.
        /// </summary>
        private void txtComment_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtComment_Validated(sender, new EventArgs());
            }
        }

        private void txtComment_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is not null)
            {
                // Same null-equals-empty rule as the test number, so clearing a stored comment
                // stores an empty string.
                if ((mtsdTestData.TestComment ?? "") != (txtComment.Text ?? ""))
                {
                    mtsdTestData.TestComment = txtComment.Text;
                    mblnEdited = true;
                    var withEventHandler1 = DataEdited;
                    if (withEventHandler1 is not null)
                    {
                        withEventHandler1(this, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Runs Validating by hand with a fresh CancelEventArgs and commits only if it did not
        /// cancel, matching what focus loss does. A rejected entry shows the message box and leaves
        /// focus where it is.
        /// </summary>
        private void txtError_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancelArgs = new CancelEventArgs();
                txtError_Validating(sender, cancelArgs);
                if (!cancelArgs.Cancel)
                    txtError_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Stores the average difference as a nullable decimal on check record 0. A number is saved
        /// when it differs from the stored value or when nothing is stored. Text that does not
        /// parse, including empty text, clears a stored value to null. Example: typing 1.50 over a
        /// stored 1.5 is no change, because decimal equality ignores trailing zeros, so nothing is
        /// written and the box keeps 1.50.
        /// </summary>
        private void txtError_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                decimal decNewValue;
                decimal? decost = null;

                var blnSave = false;

                if (decimal.TryParse(txtError.Text, out decNewValue))
                {
                    if (!fcTestData.AverageDifference.HasValue || fcTestData.AverageDifference.Value != decNewValue)
                    {
                        blnSave = true;
                        decost = decNewValue;
                    }
                }
                else
                {
                    // An empty box reaches here because TryParse fails on it. A stored value is
                    // then cleared to null and the box renders as empty.
                    if (fcTestData.AverageDifference.HasValue)
                    {
                        blnSave = true;
                        decost = null;
                    }
                }

                if (blnSave)
                {
                    fcTestData.AverageDifference = decost; ;
                    txtError.Text = fcTestData.AverageDifference.ToString();
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(sender, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Only checks that non-empty text parses as a decimal under the current culture. Unlike
        /// the hour fields there is no range limit, so negative differences pass.
        /// </summary>
        private void txtError_Validating(System.Object sender, CancelEventArgs e)
        {
            decimal decResult;

            if (!string.IsNullOrEmpty(txtError.Text) && !decimal.TryParse(txtError.Text, out decResult))
            {
                Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtError.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Same Validating-then-Validated sequence on Return as the difference box.
        /// </summary>
        private void txtHoursUsed_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancelArgs = new CancelEventArgs();
                txtHoursUsed_Validating(sender, cancelArgs);
                if (!cancelArgs.Cancel)
                    txtHoursUsed_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Parses the text as a decimal but stores an int. The comparison promotes the stored int
        /// to decimal, and the cast truncates toward zero. Example: with 12 stored, typing 12.7
        /// differs, so 12 is stored, the box is rewritten to 12, and DataEdited still fires. Typing
        /// 12.0 is equal, so nothing changes and the box keeps 12.0.
        /// </summary>
        private void txtHoursUsed_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                decimal decNewValue;
                int? intNew = null;

                var blnSave = false;

                if (decimal.TryParse(txtHoursUsed.Text, out decNewValue))
                {
                    if (!fcTestData.NumberOfHoursUsed.HasValue || fcTestData.NumberOfHoursUsed.Value != decNewValue)
                    {
                        blnSave = true;
                        // Validating has already limited the text to 0 through 2208 on both the
                        // focus-loss and Return paths, so this cast stays within int.
                        intNew = (int)decNewValue;
                    }
                }
                else
                {
                    if (fcTestData.NumberOfHoursUsed.HasValue)
                    {
                        blnSave = true;
                        intNew = null;
                    }
                }

                if (blnSave)
                {
                    fcTestData.NumberOfHoursUsed = intNew; ;
                    // Rewriting from the stored int shows the truncated value, so the box matches
                    // what was saved.
                    txtHoursUsed.Text = fcTestData.NumberOfHoursUsed.ToString();
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(sender, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Accepts empty text or a decimal from 0 to 2208. Fractional values pass here and are
        /// truncated when committed.
        /// </summary>
        private void txtHoursUsed_Validating(System.Object sender, CancelEventArgs e)
        {
            decimal decResult = -1;

            if (!string.IsNullOrEmpty(txtHoursUsed.Text))
            {
                if (!decimal.TryParse(txtHoursUsed.Text, out decResult))
                {
                    Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtHoursUsed.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                    return;
                }
                else
                {
                    // Both bounds are inclusive: 0 and 2208 pass, while -1 and 2208.5 are
                    // rejected.
                    if (decResult < 0m || decResult > 2208m)
                    {
                        Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtHoursUsed.Text), MsgBoxStyle.OkOnly, "breez75");
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Same Return handling as the hours-used box.
        /// </summary>
        private void txtCoFire_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancelArgs = new CancelEventArgs();
                txtCoFire_Validating(sender, cancelArgs);
                if (!cancelArgs.Cancel)
                    txtCoFire_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Same parse, truncate and compare steps as the hours-used handler, writing
        /// NumberOfHoursExcludedCofiring. Example: with nothing stored, typing 5 saves 5. Clearing
        /// the box then sets the value back to null.
        /// </summary>
        private void txtCoFire_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                decimal decNewValue;
                int? intNew = null;

                var blnSave = false;

                if (decimal.TryParse(txtCoFire.Text, out decNewValue))
                {
                    if (!fcTestData.NumberOfHoursExcludedCofiring.HasValue || fcTestData.NumberOfHoursExcludedCofiring.Value != decNewValue)
                    {
                        blnSave = true;
                        intNew = (int)decNewValue;
                    }
                }
                else
                {
                    if (fcTestData.NumberOfHoursExcludedCofiring.HasValue)
                    {
                        blnSave = true;
                        intNew = null;
                    }
                }

                if (blnSave)
                {
                    fcTestData.NumberOfHoursExcludedCofiring = intNew; ;
                    txtCoFire.Text = fcTestData.NumberOfHoursExcludedCofiring.ToString();
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(sender, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Same 0 to 2208 inclusive rule as hours used, checked for this box alone.
        /// </summary>
        private void txtCoFire_Validating(System.Object sender, CancelEventArgs e)
        {
            decimal decResult = -1;

            if (!string.IsNullOrEmpty(txtCoFire.Text))
            {
                if (!decimal.TryParse(txtCoFire.Text, out decResult))
                {
                    Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtCoFire.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                    return;
                }
                else
                {
                    if (decResult < 0m || decResult > 2208m)
                    {
                        Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtCoFire.Text), MsgBoxStyle.OkOnly, "breez75");
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Same Return handling as the other numeric boxes.
        /// </summary>
        private void txtRamping_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancelArgs = new CancelEventArgs();
                txtRamping_Validating(sender, cancelArgs);
                if (!cancelArgs.Cancel)
                    txtRamping_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Same steps as the cofire handler, writing NumberOfHoursExcludedRamping on check record
        /// 0. A fraction such as 3.9 is stored as 3.
        /// </summary>
        private void txtRamping_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                decimal decNewValue;
                int? intNew = null;

                var blnSave = false;

                if (decimal.TryParse(txtRamping.Text, out decNewValue))
                {
                    if (!fcTestData.NumberOfHoursExcludedRamping.HasValue || fcTestData.NumberOfHoursExcludedRamping.Value != decNewValue)
                    {
                        blnSave = true;
                        intNew = (int)decNewValue;
                    }
                }
                else
                {
                    if (fcTestData.NumberOfHoursExcludedRamping.HasValue)
                    {
                        blnSave = true;
                        intNew = null;
                    }
                }

                if (blnSave)
                {
                    fcTestData.NumberOfHoursExcludedRamping = intNew; ;
                    txtRamping.Text = fcTestData.NumberOfHoursExcludedRamping.ToString();
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(sender, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Same empty-or-0-to-2208 rule as the other hour boxes.
        /// </summary>
        private void txtRamping_Validating(System.Object sender, CancelEventArgs e)
        {
            decimal decResult = -1;

            if (!string.IsNullOrEmpty(txtRamping.Text))
            {
                if (!decimal.TryParse(txtRamping.Text, out decResult))
                {
                    Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtRamping.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                    return;
                }
                else
                {
                    if (decResult < 0m || decResult > 2208m)
                    {
                        Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtRamping.Text), MsgBoxStyle.OkOnly, "breez75");
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Same Return handling as the other numeric boxes.
        /// </summary>
        private void txtLowLoad_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancelArgs = new CancelEventArgs();
                txtLowLoad_Validating(sender, cancelArgs);
                if (!cancelArgs.Cancel)
                    txtLowLoad_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Same steps as the cofire handler, writing NumberOfHoursExcludedLowRange. With no check
        /// record present, the typed text stays in the box and nothing is stored.
        /// </summary>
        private void txtLowLoad_Validated(object sender, System.EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadCheck fcTestData = null;

            if (mtsdTestData.FuelFlowToLoadTestData.Count > 0)
            {
                fcTestData = mtsdTestData.FuelFlowToLoadTestData[0];
            }

            if (fcTestData is not null)
            {
                decimal decNewValue;
                int? intNew = null;

                var blnSave = false;

                if (decimal.TryParse(txtLowLoad.Text, out decNewValue))
                {
                    if (!fcTestData.NumberOfHoursExcludedLowRange.HasValue || fcTestData.NumberOfHoursExcludedLowRange.Value != decNewValue)
                    {
                        blnSave = true;
                        intNew = (int)decNewValue;
                    }
                }
                else
                {
                    if (fcTestData.NumberOfHoursExcludedLowRange.HasValue)
                    {
                        blnSave = true;
                        intNew = null;
                    }
                }

                if (blnSave)
                {
                    fcTestData.NumberOfHoursExcludedLowRange = intNew; ;
                    txtLowLoad.Text = fcTestData.NumberOfHoursExcludedLowRange.ToString();
                    mblnEdited = true;
                    var withEventHandler = DataEdited;
                    if (withEventHandler is not null)
                    {
                        withEventHandler(sender, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Same empty-or-0-to-2208 rule as the other hour boxes. A parse failure shows the numeric
        /// message and returns before the range test.
        /// </summary>
        private void txtLowLoad_Validating(System.Object sender, CancelEventArgs e)
        {
            decimal decResult = -1;

            if (!string.IsNullOrEmpty(txtLowLoad.Text))
            {
                if (!decimal.TryParse(txtLowLoad.Text, out decResult))
                {
                    Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtLowLoad.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                    return;
                }
                else
                {
                    if (decResult < 0m || decResult > 2208m)
                    {
                        Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtLowLoad.Text), MsgBoxStyle.OkOnly, "breez75");
                        e.Cancel = true;
                    }
                }
            }
        }

        
    }
}
