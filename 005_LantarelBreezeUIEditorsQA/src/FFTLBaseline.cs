/*
 * A Windows Forms user control that shows and edits one fuel flow-to-load baseline test held in a
 * TestSummary. Accepted edits are written straight into that object. Callers load data through
 * Setup or the QATestSummaryData and MonitorPlan setters, and each of these runs DisplayTestData
 * to fill the boxes from the summary and its first FuelFlowToLoadBaseline record. Each editable
 * box follows one path: a Validating handler rejects bad text with a message box and cancels focus
 * loss, then a Validated handler parses the text and compares it with the stored value. Only on a
 * difference does it write the value back, set the edited flag and raise DataEdited; pressing
 * Return runs the same pair by hand. The fuel UOM list works with digit codes 1 to 9, which three
 * separate switches map to the enum, back from it, and to a unit description, so those switches
 * must change together.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml.Schema;

using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Common.General;

namespace Lantarel.Breeze.UI.Editors.QA
{
    /// <summary>
    /// Implements IQATestDataView, so a host can drive it through that interface: it reports a
    /// fixed test type, accepts data, exposes a ReadOnly switch and an edited flag, and signals
    /// stored changes through DataEdited. All state lives in the private fields below, and the
    /// controls hold only a text rendering of it, which DisplayTestData rebuilds on each load.
    /// </summary>
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class FFTLBaseline : System.Windows.Forms.UserControl, IQATestDataView
    {
        /// <summary>
        /// The summary being edited. It is null when nothing is loaded or when a summary of another
        /// test type was refused. Handlers change this object in place, so whoever passed it in
        /// holds the edited data without any separate save step here.
        /// </summary>
        private TestSummary mtsdTestData;
        private TestSummary mtsdOriginalData;
        /// <summary>
        /// Stored by Setup and the MonitorPlan setter and returned by the getter; setting it
        /// through the property also triggers a redisplay.
        /// </summary>
        private MonitoringPlan mmpMonPlan;
        private IMonitoringSystem msysSystem;
        /// <summary>
        /// Set by every handler that writes a changed value into the summary. It is cleared only
        /// when test data is loaded through Setup or QATestSummaryData, so it reports edits made
        /// since the last such load.
        /// </summary>
        private bool mblnEdited;
        /// <summary>
        /// Backing value for ReadOnly. The setter compares against it, so the control updates run
        /// only when the value actually changes.
        /// </summary>
        private bool mblnReadOnly;

        /// <summary>
        /// Designer container that owns ErrorProvider1; Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.GroupBox fraFFTL;
        internal System.Windows.Forms.TableLayoutPanel tlpFFTL;
        internal System.Windows.Forms.GroupBox fraSummary;
        internal System.Windows.Forms.GroupBox fraBaseData;
        internal System.Windows.Forms.TableLayoutPanel tlpSummary;
        internal System.Windows.Forms.TableLayoutPanel tlpSummaryTop;
        internal System.Windows.Forms.Panel pnlSummaryLeft;
        internal System.Windows.Forms.Panel pnlSummaryRight;
        internal System.Windows.Forms.TableLayoutPanel tlpBaseData;
        internal System.Windows.Forms.GroupBox fraExlusions;
        internal System.Windows.Forms.TableLayoutPanel tlpExclusions;
        internal System.Windows.Forms.Panel pnlCoFire;
        internal System.Windows.Forms.TextBox txtCoFire;
        internal System.Windows.Forms.Label lblCoFire;
        internal System.Windows.Forms.Panel pnlRamping;
        internal System.Windows.Forms.TextBox txtRamping;
        internal System.Windows.Forms.Label lblRamping;
        internal System.Windows.Forms.Panel pnlLowLoad;
        internal System.Windows.Forms.TextBox txtLowLoad;
        internal System.Windows.Forms.Label lblLowLoad;
        internal System.Windows.Forms.Panel pnlSummaryBottom;
        internal System.Windows.Forms.TextBox txtComment;
        internal System.Windows.Forms.Label lblComment;
        internal System.Windows.Forms.TableLayoutPanel tlpDataTop;
        internal System.Windows.Forms.TextBox txtTestNumber;
        internal System.Windows.Forms.TextBox txtUSP;
        internal System.Windows.Forms.Label lblTestNumber;
        internal System.Windows.Forms.Label lblUSP;
        internal System.Windows.Forms.TextBox txtMID;
        internal System.Windows.Forms.Label lblMID;
        internal System.Windows.Forms.TextBox txtTestStart;
        internal System.Windows.Forms.Label lblTestStart;
        internal System.Windows.Forms.TextBox txtTestEnd;
        internal System.Windows.Forms.Label lblTestEnd;
        internal System.Windows.Forms.Panel pnlDataTopLeft;
        internal System.Windows.Forms.Label lblAccuracyID;
        internal System.Windows.Forms.Panel pnlDataTopRight;
        internal System.Windows.Forms.Label lblBaselineFTLRatio;
        internal System.Windows.Forms.Label lblFuelUOM;
        internal System.Windows.Forms.Label lblFuel;
        internal System.Windows.Forms.Label lblLoad;
        internal System.Windows.Forms.Label lblBaselineGHR;
        internal System.Windows.Forms.Label lblHeatRateUOM;
        internal System.Windows.Forms.Label lblHeatRate;
        internal System.Windows.Forms.Label lblPEIID;
        internal System.Windows.Forms.TextBox txtBaselineFTLRatio;
        internal System.Windows.Forms.TextBox txtFuel;
        internal System.Windows.Forms.TextBox txtLoad;
        internal System.Windows.Forms.TextBox txtAccuracyID;
        internal System.Windows.Forms.ComboBox cmbFuelUOM;
        internal System.Windows.Forms.TextBox txtBaselineGHR;
        internal System.Windows.Forms.TextBox txtHeatRate;
        internal System.Windows.Forms.TextBox txtPEIID;
        internal System.Windows.Forms.ComboBox cmbHeatRateUOM;
        /// <summary>
        /// Used here not for errors but to show, as the tooltip of its icon beside cmbFuelUOM, the
        /// unit text that matches the chosen digit code. Setting an empty string removes the icon.
        /// </summary>
        internal System.Windows.Forms.ErrorProvider ErrorProvider1;

        /// <summary>
        /// Raised after a handler has written a changed value into the summary and set the edited
        /// flag, and never raised when the parsed value equals the stored one. The UOM, id and
        /// comment handlers pass this control as sender, while the numeric and date handlers pass
        /// on the sender they received.
        /// </summary>
        public event IQATestDataView.DataEditedEventHandler DataEdited;

        /// <summary>
        /// True only when a summary is held and its type code is FFTLBAS; with no summary loaded
        /// the result is false.
        /// </summary>
        public bool CheckQATestType()
        {
            if (mtsdTestData is object)
            {
                return mtsdTestData.TestTypeCode == TestTypeCodeType.FFTLBAS;
            }
            return false;
        }

        /// <summary>
        /// Hidden from the designer's property grid. Becomes true once any handler has stored a
        /// change since the last load through Setup or QATestSummaryData.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public bool HasBeenEdited
        {
            get
            {
                return mblnEdited;
            }
        }

        /// <summary>
        /// Setting the plan re-runs DisplayTestData but, unlike the other loading paths, leaves the
        /// edited flag as it was.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public MonitoringPlan MonitorPlan
        {
            get
            {
                return mmpMonPlan;
            }

            set
            {
                mmpMonPlan = value;
                DisplayTestData();
            }
        }

        /// <summary>
        /// Setting this is the main loading path when the plan is supplied separately. It
        /// type-checks the summary, enables or disables the editor, redisplays, and marks the
        /// control unedited, in that order.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public TestSummary QATestSummaryData
        {
            get
            {
                return mtsdTestData;
            }

            set
            {
                // A null value is accepted and simply empties the display. Only a non-null summary
                // of another type is refused: an error message is raised and the control is left
                // holding nothing.
                if (value is object && value.TestTypeCode != TestTypeCodeType.FFTLBAS)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0050", string.Format("Attempting to use a Fuel Flow-to-Load Baseline control for a non-FFTL baseline (test type '{0}').", value.TestTypeCode));
                    mtsdTestData = null;
                }
                else
                {
                    mtsdTestData = value;
                }

                // Disables the whole group box when no summary is held, so nothing can be typed
                // into fields that have no data behind them. Setup does not touch this, so the
                // enabled state follows only this setter.
                fraFFTL.Enabled = mtsdTestData is object;

                DisplayTestData();
                // Reset after DisplayTestData rather than before it, so a fresh load always
                // reports no edits, even if filling the boxes passed through a change handler.
                mblnEdited = false;
            }
        }

        /// <summary>
        /// Always FFTLBAS, the same code that both loading paths require of a summary.
        /// </summary>
        public TestTypeCodeType QATestType
        {
            get
            {
                return TestTypeCodeType.FFTLBAS;
            }
        }

        /// <summary>
        /// Switches every editable field between view and edit mode. Loaded data is kept as it is;
        /// only user input is blocked.
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return mblnReadOnly;
            }

            set
            {
                if (value != mblnReadOnly)
                {
                    mblnReadOnly = value;

                    // ComboBox has no ReadOnly property, so the two UOM lists are disabled
                    // instead, which also greys them out.
                    cmbFuelUOM.Enabled = !mblnReadOnly;
                    cmbHeatRateUOM.Enabled = !mblnReadOnly;

                    // txtUSP and txtMID are left out of this list because the designer makes them
                    // permanently read-only; they only display the summary's unit and system ids.
                    txtTestNumber.ReadOnly = mblnReadOnly;
                    txtTestStart.ReadOnly = mblnReadOnly;
                    txtTestEnd.ReadOnly = mblnReadOnly;
                    txtAccuracyID.ReadOnly = mblnReadOnly;
                    txtPEIID.ReadOnly = mblnReadOnly;
                    txtLoad.ReadOnly = mblnReadOnly;
                    txtFuel.ReadOnly = mblnReadOnly;
                    txtBaselineFTLRatio.ReadOnly = mblnReadOnly;
                    txtHeatRate.ReadOnly = mblnReadOnly;
                    txtBaselineGHR.ReadOnly = mblnReadOnly;
                    txtComment.ReadOnly = mblnReadOnly;
                    txtCoFire.ReadOnly = mblnReadOnly;
                    txtRamping.ReadOnly = mblnReadOnly;
                    txtLowLoad.ReadOnly = mblnReadOnly;
                }
            }
        }

        /// <summary>
        /// Loads a summary and plan in one call, with the same type check as QATestSummaryData. It
        /// redisplays once rather than once per property, and then clears the edited flag. Unlike
        /// that setter it does not change the group box's enabled state.
        /// </summary>
        public void Setup(TestSummary tsdTestSummaryData, MonitoringPlan mpMonitoringPlan)
        {
            if (tsdTestSummaryData is object && tsdTestSummaryData.TestTypeCode != TestTypeCodeType.FFTLBAS)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0051", string.Format("Attempting to use a Fuel Flow-to-Load Baseline control for a non-FFTL baseline (test type '{0}').", tsdTestSummaryData.TestTypeCode));
                mtsdTestData = null;
            }
            else
            {
                mtsdTestData = tsdTestSummaryData;
            }

            // The plan is stored even when the summary was refused.
            mmpMonPlan = mpMonitoringPlan;

            DisplayTestData();
            mblnEdited = false;
        }

        /// <summary>
        /// Builds the controls and fills the two UOM lists. The lists are filled only here and
        /// never rebuilt, so they do not depend on data loaded later.
        /// </summary>
        public FFTLBaseline()
        {
            // This call is required by the designer.
            InitializeComponent();
            // Add any initialization after the InitializeComponent() call.
            InitializeComboBoxes();
        }

        /// <summary>
        /// Fills the fuel list with digit codes and the heat-rate list with enum names. The
        /// handlers below parse these item strings back, so the item text is part of the data
        /// format.
        /// </summary>
        private void InitializeComboBoxes()
        {
            // Enum.GetNames yields names in the order of the enum's values, so the digits appear
            // in that order. A member with no case below, NONE included, adds no item, so NONE
            // cannot be picked from the list; blank text stands for it.
            cmbFuelUOM.Items.Clear();

            foreach (string strUOMName in Enum.GetNames(typeof(FuelFlowToLoadBaselineUnitsOfMeasureCodeType)))
            {
                // Enum.Parse returns a boxed member. Converting it to int and casting back gives
                // the typed value the switch needs.
                var intUOMCode = (FuelFlowToLoadBaselineUnitsOfMeasureCodeType)Conversions.ToInteger(Enum.Parse(typeof(FuelFlowToLoadBaselineUnitsOfMeasureCodeType), strUOMName));
                switch (intUOMCode)
                {
                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MWe:
                        {
                            cmbFuelUOM.Items.Add("1");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_klb_per_hr:
                        {
                            cmbFuelUOM.Items.Add("2");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MWe:
                        {
                            cmbFuelUOM.Items.Add("3");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_klb_per_hr:
                        {
                            cmbFuelUOM.Items.Add("4");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MWe:
                        {
                            cmbFuelUOM.Items.Add("5");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_klb_per_hr:
                        {
                            cmbFuelUOM.Items.Add("6");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MMBtu_per_hr:
                        {
                            cmbFuelUOM.Items.Add("7");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MMBtu_per_hr:
                        {
                            cmbFuelUOM.Items.Add("8");
                            break;
                        }

                    case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MMBtu_per_hr:
                        {
                            cmbFuelUOM.Items.Add("9");
                            break;
                        }
                }
            }

            // The heat-rate list holds enum names rather than codes, so the stored value and the
            // visible text are linked by name.
            cmbHeatRateUOM.Items.Clear();

            foreach (string strUOMName in Enum.GetNames(typeof(GHRUnitsOfMeasureCodeType)))
            {
                var intUOMCode = (GHRUnitsOfMeasureCodeType)Conversions.ToInteger(Enum.Parse(typeof(GHRUnitsOfMeasureCodeType), strUOMName));
                // Only BTU_per_KWH and LB_per_MWH are offered, each shown by its enum name.
                // cmbHeatRateUOM_Validated parses these exact names back, so renaming either
                // member changes both what is listed and what can be stored.
                switch (intUOMCode)
                {
                    case GHRUnitsOfMeasureCodeType.BTU_per_KWH:
                    case GHRUnitsOfMeasureCodeType.LB_per_MWH:
                        {
                            cmbHeatRateUOM.Items.Add(strUOMName);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Copies the held summary into every box, or blanks every box when none is held, then
        /// refreshes the fuel unit description. Setting Text here does not run the Validated
        /// handlers, so showing data does not by itself write anything back.
        /// </summary>
        private void DisplayTestData()
        {
            if (mtsdTestData is object)
            {
                txtUSP.Text = mtsdTestData.UnitId;
                txtMID.Text = mtsdTestData.MonitoringSystemId;
                txtTestNumber.Text = mtsdTestData.TestNumber;

                // Nullable ToString prints the DateTime in the current culture's default format,
                // and the date handlers read it back with DateTime.TryParse in that same culture,
                // so a shown time parses back to the same value.
                if (mtsdTestData.BeginDateHour_.HasValue)
                {
                    txtTestStart.Text = mtsdTestData.BeginDateHour_.ToString();
                }
                else
                {
                    txtTestStart.Text = "";
                }

                if (mtsdTestData.EndDateHour_.HasValue)
                {
                    txtTestEnd.Text = mtsdTestData.EndDateHour_.ToString();
                }
                else
                {
                    txtTestEnd.Text = "";
                }

                txtComment.Text = mtsdTestData.TestComment;

                // Only the first baseline record is shown or edited. With an empty list the
                // baseline fields are blanked, and every baseline handler below then returns
                // without storing anything typed there.
                FuelFlowToLoadBaseline ftlbBaseline = null;
                if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
                {
                    ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
                }

                if (ftlbBaseline is object)
                {
                    txtAccuracyID.Text = ftlbBaseline.AccuracyTestNumber;
                    txtPEIID.Text = ftlbBaseline.PeiTestNumber;
                    // Nullable numbers print as an empty string when they have no value, so a
                    // missing average shows as a blank box and parses back as missing.
                    txtLoad.Text = ftlbBaseline.AverageLoad.ToString();
                    txtFuel.Text = ftlbBaseline.AverageFuelFlowRate.ToString();
                    txtBaselineFTLRatio.Text = ftlbBaseline.BaselineFuelFlowToLoadRatio.ToString();
                    txtHeatRate.Text = ftlbBaseline.AverageHourlyHeatInputRate.ToString();
                    txtBaselineGHR.Text = ftlbBaseline.BaselineGhr.ToString();

                    // Maps the stored enum to the digit shown in the list. NONE blanks the text; a
                    // member with no case here leaves whatever text the list already had.
                    switch (ftlbBaseline.FuelFlowToLoadUnitsOfMeasureCode)
                    {
                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NONE:
                            {
                                cmbFuelUOM.Text = "";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MWe:
                            {
                                cmbFuelUOM.Text = "1";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_klb_per_hr:
                            {
                                cmbFuelUOM.Text = "2";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MWe:
                            {
                                cmbFuelUOM.Text = "3";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_klb_per_hr:
                            {
                                cmbFuelUOM.Text = "4";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MWe:
                            {
                                cmbFuelUOM.Text = "5";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_klb_per_hr:
                            {
                                cmbFuelUOM.Text = "6";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MMBtu_per_hr:
                            {
                                cmbFuelUOM.Text = "7";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MMBtu_per_hr:
                            {
                                cmbFuelUOM.Text = "8";
                                break;
                            }

                        case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MMBtu_per_hr:
                            {
                                cmbFuelUOM.Text = "9";
                                break;
                            }
                    }

                    // Any code other than NONE is written by its enum name, so a code outside the
                    // two listed names still shows as typed text.
                    if (ftlbBaseline.GhrUnitsOfMeasureCode != GHRUnitsOfMeasureCodeType.NONE)
                    {
                        cmbHeatRateUOM.Text = ftlbBaseline.GhrUnitsOfMeasureCode.ToString();
                    }
                    else
                    {
                        cmbHeatRateUOM.Text = "";
                    }

                    // The three exclusion counts share the blank-for-missing rule used for the
                    // averages above.
                    txtCoFire.Text = ftlbBaseline.NumberOfHoursExcludedCofiring.ToString();
                    txtRamping.Text = ftlbBaseline.NumberOfHoursExcludedRamping.ToString();
                    txtLowLoad.Text = ftlbBaseline.NumberOfHoursExcludedLowRange.ToString();
                }
                else
                {
                    txtAccuracyID.Text = "";
                    txtPEIID.Text = "";
                    txtLoad.Text = "";
                    txtFuel.Text = "";
                    txtBaselineFTLRatio.Text = "";
                    txtHeatRate.Text = "";
                    txtBaselineGHR.Text = "";
                    cmbFuelUOM.Text = "";
                    cmbHeatRateUOM.Text = "";
                    txtCoFire.Text = "";
                    txtRamping.Text = "";
                    txtLowLoad.Text = "";
                }
            }
            else
            {
                // With no summary, every field is blanked, including the read-only id boxes.
                txtUSP.Text = "";
                txtMID.Text = "";
                txtTestNumber.Text = "";
                txtTestStart.Text = "";
                txtTestEnd.Text = "";
                txtComment.Text = "";
                txtAccuracyID.Text = "";
                txtPEIID.Text = "";
                txtLoad.Text = "";
                txtFuel.Text = "";
                txtBaselineFTLRatio.Text = "";
                txtHeatRate.Text = "";
                txtBaselineGHR.Text = "";
                cmbFuelUOM.Text = "";
                cmbHeatRateUOM.Text = "";
                txtCoFire.Text = "";
                txtRamping.Text = "";
                txtLowLoad.Text = "";
            }

            // Runs after both branches, so the unit description beside the fuel list always
            // matches the text just shown.
            SetBaselineFFTLUOMErrorProvider();
        }

        /// <summary>
        /// Reads the visible combo text rather than the stored code. Information.IsNumeric and
        /// Conversions.ToDecimal accept forms such as "3.0", which equals 3 and shows
        /// "(lb/hr)/MWe". Any other number, such as 10 or 2.5, and any non-numeric or blank text
        /// clears the description.
        /// </summary>
        private void SetBaselineFFTLUOMErrorProvider()
        {
            if (Information.IsNumeric(cmbFuelUOM.Text))
            {
                decimal intUOMCode = Conversions.ToDecimal(cmbFuelUOM.Text);
                switch (intUOMCode)
                {
                    case decimal d when d == 1:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "hscfh/MWe");
                            break;
                        }

                    case decimal d when d == 2:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "hscfh/(klb/hr)");
                            break;
                        }

                    case decimal d when d == 3:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/MWe");
                            break;
                        }

                    case decimal d when d == 4:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/(klb/hr)");
                            break;
                        }

                    case decimal d when d == 5:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "gph/MWe");
                            break;
                        }

                    case decimal d when d == 6:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "gph/(klb/hr)");
                            break;
                        }

                    case decimal d when d == 7:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "hscfh/(mmBtu/hr)");
                            break;
                        }

                    case decimal d when d == 8:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/(mmBtu/hr)");
                            break;
                        }

                    case decimal d when d == 9:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "gph/(mmBtu/hr)");
                            break;
                        }

                    default:
                        {
                            ErrorProvider1.SetError(cmbFuelUOM, "");
                            break;
                        }
                }
            }
            else
            {
                ErrorProvider1.SetError(cmbFuelUOM, "");
            }
        }

        /// <summary>
        /// Picking from the list commits at once through the Validated logic, without waiting for
        /// focus to leave. This path skips the Validating check, which every list item passes
        /// anyway.
        /// </summary>
        private void cmbFuelUOM_SelectedIndexChanged(object sender, EventArgs e)
        {
            cmbFuelUOM_Validated(this, new EventArgs());
        }

        /// <summary>
        /// Turns the list text into an enum code and stores it on the first baseline record. Blank
        /// or unrecognised text stores NONE. With no summary or no baseline record, nothing
        /// happens.
        /// </summary>
        private void cmbFuelUOM_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                FuelFlowToLoadBaselineUnitsOfMeasureCodeType intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NONE;

                // Blank text fails the first test and stores NONE, which is how a user clears the
                // unit.
                if (!string.IsNullOrEmpty(cmbFuelUOM.Text) && Information.IsNumeric(cmbFuelUOM.Text))
                {
                    int intUOM = -1;
                    // int.TryParse sets its output to 0 when it fails. Text such as "3.5", which
                    // IsNumeric accepts, therefore falls to the default case and maps to NONE.
                    int.TryParse(cmbFuelUOM.Text, out intUOM);
                    switch (intUOM)
                    {
                        case 1:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MWe;
                                break;
                            }

                        case 2:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_klb_per_hr;
                                break;
                            }

                        case 3:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MWe;
                                break;
                            }

                        case 4:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_klb_per_hr;
                                break;
                            }

                        case 5:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MWe;
                                break;
                            }

                        case 6:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_klb_per_hr;
                                break;
                            }

                        case 7:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.hscfh_per_MMBtu_per_hr;
                                break;
                            }

                        case 8:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.lb_per_hr_per_MMBtu_per_hr;
                                break;
                            }

                        case 9:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.gph_per_MMBtu_per_hr;
                                break;
                            }

                        default:
                            {
                                intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NONE;
                                break;
                            }
                    }
                }
                else
                {
                    intUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NONE;
                }

                // => Set the value to the JSON object
                if (ftlbBaseline.FuelFlowToLoadUnitsOfMeasureCode != intUOMCode)
                {
                    // Writes only on a real change. The description is refreshed here because the
                    // stored code moved; DisplayTestData refreshes it on each load.
                    ftlbBaseline.FuelFlowToLoadUnitsOfMeasureCode = intUOMCode;
                    SetBaselineFFTLUOMErrorProvider();
                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Blank text is allowed and means NONE. Non-numeric text, and any number that is not a
        /// whole number from 1 to 9, shows a message and cancels, which keeps focus in the list.
        /// For "3.5", int.TryParse fails and leaves 0, which the range test rejects.
        /// </summary>
        private void cmbFuelUOM_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbFuelUOM.Text))
            {
                if (!Information.IsNumeric(cmbFuelUOM.Text))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid Fuel Flow-to-Load baseline UOM code.", cmbFuelUOM.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
                else
                {
                    int intUOM = -1;
                    int.TryParse(cmbFuelUOM.Text, out intUOM);
                    if (intUOM < 1 || intUOM > 9)
                    {
                        _ = Interaction.MsgBox(string.Format("{0} is not a valid Fuel Flow-to-Load baseline UOM code.", cmbFuelUOM.Text), MsgBoxStyle.OkOnly, "breez75");
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// As with the fuel list, choosing an item commits at once and bypasses Validating; the
        /// listed names always pass it.
        /// </summary>
        private void cmbHeatRateUOM_SelectedIndexChanged(object sender, EventArgs e)
        {
            cmbHeatRateUOM_Validated(this, new EventArgs());
        }

        /// <summary>
        /// Parses the list text as a GHRUnitsOfMeasureCodeType name and stores it on the first
        /// baseline record, then flags the edit and raises DataEdited. Without a summary or a
        /// baseline record, nothing is stored.
        /// </summary>
        private void cmbHeatRateUOM_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                bool blnChanged = false;
                GHRUnitsOfMeasureCodeType intUOMCode = GHRUnitsOfMeasureCodeType.NONE;

                // => Get the selected name
                if (!string.IsNullOrEmpty(cmbHeatRateUOM.Text) && Enum.IsDefined(typeof(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text))
                {
                    // Enum.IsDefined with a string matches only an exact, case-sensitive member
                    // name, so "btu_per_kwh" or a numeric string is handled like blank text. When
                    // the stored code is NONE, any defined name counts as a change, even the name
                    // "NONE" itself.
                    intUOMCode = (GHRUnitsOfMeasureCodeType)Conversions.ToInteger(Enum.Parse(typeof(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text));
                    blnChanged = ftlbBaseline.GhrUnitsOfMeasureCode == GHRUnitsOfMeasureCodeType.NONE || ftlbBaseline.GhrUnitsOfMeasureCode != intUOMCode;
                }
                else
                {
                    // Blank or unknown text resets the stored code to NONE, and counts as a change
                    // only if a code was set.
                    intUOMCode = GHRUnitsOfMeasureCodeType.NONE;
                    blnChanged = ftlbBaseline.GhrUnitsOfMeasureCode != intUOMCode;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.GhrUnitsOfMeasureCode = intUOMCode;
                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Blank text is allowed and clears the unit. Any other text must be an exact member name,
        /// or the message shows and focus stays in the list.
        /// </summary>
        private void cmbHeatRateUOM_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!string.IsNullOrEmpty(cmbHeatRateUOM.Text) && !Enum.IsDefined(typeof(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text))
            {
                _ = Interaction.MsgBox(string.Format("{0} is not a valid baseline GHR UOM.", cmbHeatRateUOM.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Return commits the test number without leaving the box. Free-text fields have no
        /// Validating step, so any text is accepted.
        /// </summary>
        private void txtTestNumber_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtTestNumber_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Writes the typed test number onto the summary itself, not onto a baseline record, so it
        /// works even when the baseline list is empty. Null and empty are treated alike on both
        /// sides, so blanking a box whose stored value is null raises nothing.
        /// </summary>
        private void txtTestNumber_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is object)
            {
                if ((mtsdTestData.TestNumber ?? "") != (txtTestNumber.Text ?? ""))
                {
                    mtsdTestData.TestNumber = txtTestNumber.Text;
                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Return commits the PEI test id in place, with no format check.
        /// </summary>
        private void txtPEIID_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtPEIID_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Needs a baseline record. With none, the typed text stays in the box but is not stored,
        /// and no event is raised.
        /// </summary>
        private void txtPEIID_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                if ((ftlbBaseline.PeiTestNumber ?? "") != (txtPEIID.Text ?? ""))
                {
                    ftlbBaseline.PeiTestNumber = txtPEIID.Text;
                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Return commits the accuracy test id in place, with no format check.
        /// </summary>
        private void txtAccuracyID_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtAccuracyID_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Same rule as the PEI id: the text is stored on the first baseline record, with null and
        /// empty treated as equal, and nothing is stored when that record is absent.
        /// </summary>
        private void txtAccuracyID_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                if ((ftlbBaseline.AccuracyTestNumber ?? "") != (txtAccuracyID.Text ?? ""))
                {
                    ftlbBaseline.AccuracyTestNumber = txtAccuracyID.Text;
                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Commits the comment on Return as well as on focus loss. The designer caps its length at
        /// 1000 characters.
        /// </summary>
        private void txtComment_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                txtComment_Validated(sender, new EventArgs());
            }
        }

        /// <summary>
        /// The comment belongs to the summary, so, like the test number, it is stored whether or
        /// not a baseline record exists.
        /// </summary>
        private void txtComment_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is object)
            {
                if ((mtsdTestData.TestComment ?? "") != (txtComment.Text ?? ""))
                {
                    mtsdTestData.TestComment = txtComment.Text;
                    mblnEdited = true;
                    if (DataEdited is not null)
                        DataEdited(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Runs Validating by hand with a fresh CancelEventArgs and commits only when that was not
        /// cancelled, matching what WinForms does on focus loss. Focus does not move either way.
        /// </summary>
        private void txtCoFire_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtCoFire_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtCoFire_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the cofiring exclusion hours on the first baseline record. Text that does not
        /// parse, blank included, clears a stored value. A parsed number is compared with the
        /// stored whole number and then truncated to store it.
        /// </summary>
        private void txtCoFire_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                bool blnChanged = false;
                decimal decValue = 0;
                int? intNumHours = null;

                if (decimal.TryParse(txtCoFire.Text, out decValue))
                {
                    // Compares the typed decimal before truncating. For example, "12.7" differs
                    // from a stored 12, so 12 is stored again and DataEdited is raised, after
                    // which the box is rewritten to "12".
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedCofiring is null || (decimal)ftlbBaseline.NumberOfHoursExcludedCofiring.Value != decValue;
                    intNumHours = (int)decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedCofiring.HasValue;
                    intNumHours = null;
                }

                // => Set the hours if they have changed
                if (blnChanged)
                {
                    ftlbBaseline.NumberOfHoursExcludedCofiring = intNumHours;
                    // Rewriting the box shows the stored, truncated form. After a change the text
                    // therefore matches the data, and cleared hours show as blank.
                    txtCoFire.Text = ftlbBaseline.NumberOfHoursExcludedCofiring.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Blank is allowed and means no value. Numbers from 0 to 2208 inclusive pass, fractions
        /// included: 2208.5 is rejected, while 2207.9 passes and later stores 2207.
        /// </summary>
        private void txtCoFire_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = -1;
            if (!string.IsNullOrEmpty(txtCoFire.Text))
            {
                if (!decimal.TryParse(txtCoFire.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtCoFire.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
                else if (decValue < 0 || decValue > 2208)
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtCoFire.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Same Return handling as the cofiring box, applied to the ramping hours.
        /// </summary>
        private void txtRamping_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtRamping_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtRamping_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same parse, compare, truncate and rewrite rules as the cofiring hours, applied to
        /// NumberOfHoursExcludedRamping.
        /// </summary>
        private void txtRamping_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                bool blnChanged = false;
                decimal decValue = 0;
                int? intNumHours = null;

                if (decimal.TryParse(txtRamping.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedRamping is null || (decimal)ftlbBaseline.NumberOfHoursExcludedRamping.Value != decValue;
                    intNumHours = (int)decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedRamping.HasValue;
                    intNumHours = null;
                }

                // => Set the hours if they have changed
                if (blnChanged)
                {
                    ftlbBaseline.NumberOfHoursExcludedRamping = intNumHours;
                    txtRamping.Text = ftlbBaseline.NumberOfHoursExcludedRamping.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same 0 to 2208 range as the other exclusion boxes; blank passes and clears the stored
        /// hours.
        /// </summary>
        private void txtRamping_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = -1;
            if (!string.IsNullOrEmpty(txtRamping.Text))
            {
                if (!decimal.TryParse(txtRamping.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtRamping.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
                else if (decValue < 0 || decValue > 2208)
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtRamping.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }

        }

        /// <summary>
        /// Same Return handling as the other exclusion boxes, applied to the low-load hours.
        /// </summary>
        private void txtLowLoad_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtLowLoad_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtLowLoad_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same rules as the cofiring hours, applied to NumberOfHoursExcludedLowRange; for example,
        /// "0.4" is truncated to 0.
        /// </summary>
        private void txtLowLoad_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                bool blnChanged = false;
                decimal decValue = 0;
                int? intNumHours = null;

                if (decimal.TryParse(txtLowLoad.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedLowRange is null || (decimal)ftlbBaseline.NumberOfHoursExcludedLowRange.Value != decValue;
                    intNumHours = (int)decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.NumberOfHoursExcludedLowRange.HasValue;
                    intNumHours = null;
                }

                // => Set the hours if they have changed
                if (blnChanged)
                {
                    ftlbBaseline.NumberOfHoursExcludedLowRange = intNumHours;
                    txtLowLoad.Text = ftlbBaseline.NumberOfHoursExcludedLowRange.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Same 0 to 2208 range as the other exclusion boxes; blank passes and clears the stored
        /// hours.
        /// </summary>
        private void txtLowLoad_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = -1;
            if (!string.IsNullOrEmpty(txtLowLoad.Text))
            {
                if (!decimal.TryParse(txtLowLoad.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtLowLoad.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
                else if (decValue < 0 || decValue > 2208)
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not between 0 and 2208.", txtLowLoad.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Return commits the end time only if it parses, as focus loss would.
        /// </summary>
        private void txtTestEnd_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtTestEnd_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    EventArgs evt = new EventArgs();
                    txtTestEnd_Validated(sender, evt);
                }
            }
        }

        /// <summary>
        /// Stores the end time on the summary itself. Blank or unparsable text clears it. Unlike
        /// the numeric boxes, the text is not rewritten, so the typed format stays until the next
        /// load.
        /// </summary>
        private void txtTestEnd_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            DateTime dttValue = DateTime.MinValue;
            DateTime? dttNew = null;
            bool blnChanged = false;

            if (DateTime.TryParse(txtTestEnd.Text, out dttValue))
            {
                // Compares whole DateTime values, so typing the same moment in another format that
                // parses to an equal value raises nothing.
                blnChanged = mtsdTestData.EndDateHour_ is null || mtsdTestData.EndDateHour_.Value != dttValue;
                dttNew = dttValue;
            }
            else
            {
                blnChanged = mtsdTestData.EndDateHour_.HasValue;
                dttNew = (DateTime?)null;
            }

            if (blnChanged)
            {
                mtsdTestData.EndDateHour_ = dttNew;

                mblnEdited = true;

                if (DataEdited is not null)
                    DataEdited(sender, new EventArgs());

            }
        }

        /// <summary>
        /// Blank text passes and clears the end time. Anything else must be readable by
        /// DateTime.TryParse in the current culture.
        /// </summary>
        private void txtTestEnd_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            DateTime dttValue = DateTime.MinValue;
            if (!string.IsNullOrEmpty(txtTestEnd.Text) && !DateTime.TryParse(txtTestEnd.Text, out dttValue))
            {
                _ = Interaction.MsgBox(string.Format("{0} is not a valid time entry.", txtTestEnd.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Return commits the start time only if it parses, as focus loss would.
        /// </summary>
        private void txtTestStart_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtTestStart_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    EventArgs evt = new EventArgs();
                    txtTestStart_Validated(sender, evt);
                }
            }
        }

        /// <summary>
        /// Same rules as the end time, applied to BeginDateHour_. Start and end are stored
        /// independently of each other.
        /// </summary>
        private void txtTestStart_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            DateTime dttValue = DateTime.MinValue;
            DateTime? dttNew = null;
            bool blnChanged = false;

            if (DateTime.TryParse(txtTestStart.Text, out dttValue))
            {
                blnChanged = mtsdTestData.BeginDateHour_ is null || mtsdTestData.BeginDateHour_.Value != dttValue;
                dttNew = dttValue;
            }
            else
            {
                blnChanged = mtsdTestData.BeginDateHour_.HasValue;
                dttNew = (DateTime?)null;
            }

            if (blnChanged)
            {
                mtsdTestData.BeginDateHour_ = dttNew;

                mblnEdited = true;

                if (DataEdited is not null)
                    DataEdited(sender, new EventArgs());
            }
        }

        /// <summary>
        /// Blank text passes and clears the start time. Anything else must parse as a DateTime in
        /// the current culture.
        /// </summary>
        private void txtTestStart_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            DateTime dttValue = DateTime.MinValue;
            if (!string.IsNullOrEmpty(txtTestStart.Text) && !DateTime.TryParse(txtTestStart.Text, out dttValue))
            {
                _ = Interaction.MsgBox(string.Format("{0} is not a valid time entry.", txtTestStart.Text), MsgBoxStyle.OkOnly, "breez75");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Return commits the average load only if Validating accepts it.
        /// </summary>
        private void txtLoad_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtLoad_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtLoad_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the average load on the first baseline record as a whole number. Unparsable or
        /// blank text clears it.
        /// </summary>
        private void txtLoad_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                // => Try to get the value and find out if it has changed
                bool blnChanged = false;
                decimal decValue = 0;
                int? intAverageLoad = null;

                if (decimal.TryParse(txtLoad.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.AverageLoad is null || (decimal)ftlbBaseline.AverageLoad.Value != decValue;
                    // The cast truncates toward zero, so "450.9" stores 450 and the box is
                    // rewritten to "450". Because Validating checks only the numeric form, a value
                    // beyond the int range makes this explicit decimal cast throw
                    // OverflowException.
                    intAverageLoad = (int)decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.AverageLoad.HasValue;
                    intAverageLoad = null;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.AverageLoad = intAverageLoad;
                    txtLoad.Text = ftlbBaseline.AverageLoad.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Checks only that the text is numeric. Negative numbers and fractions pass; fractions are
        /// truncated when stored.
        /// </summary>
        private void txtLoad_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = 0;
            if (!string.IsNullOrEmpty(txtLoad.Text))
            {
                if (!decimal.TryParse(txtLoad.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtLoad.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Return commits the average fuel flow only if Validating accepts it.
        /// </summary>
        private void txtFuel_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtFuel_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtFuel_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the average fuel flow on the first baseline record as a decimal. Unparsable or
        /// blank text clears it.
        /// </summary>
        private void txtFuel_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                // => Try to get the value and find out if it has changed
                bool blnChanged = false;
                decimal decValue = 0;
                decimal? decAverageFuel = null;

                if (decimal.TryParse(txtFuel.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.AverageFuelFlowRate is null || (decimal)ftlbBaseline.AverageFuelFlowRate.Value != decValue;
                    // Kept as a decimal with no truncation, so "12.75" is stored exactly and shown
                    // again by decimal's ToString.
                    decAverageFuel = decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.AverageFuelFlowRate.HasValue;
                    decAverageFuel = null;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.AverageFuelFlowRate = decAverageFuel;
                    txtFuel.Text = ftlbBaseline.AverageFuelFlowRate.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Only the numeric form is checked; any decimal value, including a negative one, is
        /// accepted.
        /// </summary>
        private void txtFuel_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = 0;
            if (!string.IsNullOrEmpty(txtFuel.Text))
            {
                if (!decimal.TryParse(txtFuel.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtFuel.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Return commits the baseline ratio only if Validating accepts it.
        /// </summary>
        private void txtBaselineFTLRatio_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtBaselineFTLRatio_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtBaselineFTLRatio_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the baseline fuel flow-to-load ratio as a decimal on the first baseline record.
        /// Blank or unparsable text clears it, and the box is rewritten only when the stored value
        /// changes.
        /// </summary>
        private void txtBaselineFTLRatio_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                // => Try to get the value and find out if it has changed
                bool blnChanged = false;
                decimal decValue = 0;
                decimal? decRatio = null;

                if (decimal.TryParse(txtBaselineFTLRatio.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.BaselineFuelFlowToLoadRatio is null || (decimal)ftlbBaseline.BaselineFuelFlowToLoadRatio.Value != decValue;
                    decRatio = decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.BaselineFuelFlowToLoadRatio.HasValue;
                    decRatio = null;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.BaselineFuelFlowToLoadRatio = decRatio;
                    txtBaselineFTLRatio.Text = ftlbBaseline.BaselineFuelFlowToLoadRatio.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Only the numeric form is checked. The ratio is entered by hand and not derived from the
        /// load and fuel boxes.
        /// </summary>
        private void txtBaselineFTLRatio_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = 0;
            if (!string.IsNullOrEmpty(txtBaselineFTLRatio.Text))
            {
                if (!decimal.TryParse(txtBaselineFTLRatio.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtBaselineFTLRatio.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Return commits the average heat input rate only if Validating accepts it.
        /// </summary>
        private void txtHeatRate_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtHeatRate_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtHeatRate_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the average hourly heat input rate as a decimal on the first baseline record,
        /// with the same compare, write and rewrite steps as the fuel flow.
        /// </summary>
        private void txtHeatRate_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                // => Try to get the value and find out if it has changed
                bool blnChanged = false;
                decimal decValue = 0;
                decimal? decAverageHR = null;

                if (decimal.TryParse(txtHeatRate.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.AverageHourlyHeatInputRate is null || (decimal)ftlbBaseline.AverageHourlyHeatInputRate.Value != decValue;
                    decAverageHR = decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.AverageHourlyHeatInputRate.HasValue;
                    decAverageHR = null;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.AverageHourlyHeatInputRate = decAverageHR;
                    txtHeatRate.Text = ftlbBaseline.AverageHourlyHeatInputRate.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }


        /// <summary>
        /// Only the numeric form is checked; no range is enforced.
        /// </summary>
        private void txtHeatRate_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = 0;
            if (!string.IsNullOrEmpty(txtHeatRate.Text))
            {
                if (!decimal.TryParse(txtHeatRate.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtHeatRate.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Return commits the baseline GHR only if Validating accepts it.
        /// </summary>
        private void txtBaselineGHR_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var cancel = new System.ComponentModel.CancelEventArgs();
                txtBaselineGHR_Validating(sender, cancel);
                if (!cancel.Cancel)
                {
                    txtBaselineGHR_Validated(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Stores the baseline GHR on the first baseline record as a whole number. Blank or
        /// unparsable text clears it.
        /// </summary>
        private void txtBaselineGHR_Validated(object sender, EventArgs e)
        {
            if (mtsdTestData is null)
            {
                return;
            }

            FuelFlowToLoadBaseline ftlbBaseline = null;
            if (mtsdTestData.FuelFlowToLoadBaselineData.Count > 0)
            {
                ftlbBaseline = mtsdTestData.FuelFlowToLoadBaselineData[0];
            }

            if (ftlbBaseline is object)
            {
                // => Try to get the value and find out if it has changed
                bool blnChanged = false;
                decimal decValue = 0;
                int? intBaselineGHR = null;

                if (decimal.TryParse(txtBaselineGHR.Text, out decValue))
                {
                    blnChanged = ftlbBaseline.BaselineGhr is null || (decimal)ftlbBaseline.BaselineGhr.Value != decValue;
                    // Truncates toward zero, so "10250.6" stores 10250. A value beyond the int
                    // range makes the explicit cast throw OverflowException, since Validating
                    // checks only the numeric form.
                    intBaselineGHR = (int)decValue;
                }
                else
                {
                    blnChanged = ftlbBaseline.BaselineGhr.HasValue;
                    intBaselineGHR = null;
                }

                // => Set the value to the JSON
                if (blnChanged)
                {
                    ftlbBaseline.BaselineGhr = intBaselineGHR;
                    txtBaselineGHR.Text = ftlbBaseline.BaselineGhr.ToString();

                    mblnEdited = true;

                    if (DataEdited is not null)
                        DataEdited(sender, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Only the numeric form is checked; fractions pass here and are truncated when stored.
        /// </summary>
        private void txtBaselineGHR_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            decimal decValue = 0;
            if (!string.IsNullOrEmpty(txtBaselineGHR.Text))
            {
                if (!decimal.TryParse(txtBaselineGHR.Text, out decValue))
                {
                    _ = Interaction.MsgBox(string.Format("{0} is not a valid numeric entry.", txtBaselineGHR.Text), MsgBoxStyle.OkOnly, "breez75");
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Disposes the designer container, and with it ErrorProvider1, before the base class
        /// releases the controls. The finally block makes the base call run even if that disposal
        /// throws.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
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

        /// <summary>
        /// Designer layout code: it builds the nested group boxes, table layouts and panels, and
        /// wires each editable box's KeyUp, Validating and Validated handlers, so a new field needs
        /// both its handlers and a line here. txtComment, txtTestNumber, txtAccuracyID and txtPEIID
        /// get no Validating handler. The ErrorProvider never blinks and takes its icon from the
        /// control's resource file.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FFTLBaseline));
            fraFFTL = new System.Windows.Forms.GroupBox();
            tlpFFTL = new System.Windows.Forms.TableLayoutPanel();
            fraSummary = new System.Windows.Forms.GroupBox();
            tlpSummary = new System.Windows.Forms.TableLayoutPanel();
            pnlSummaryBottom = new System.Windows.Forms.Panel();
            txtComment = new System.Windows.Forms.TextBox();
            txtComment.KeyUp += txtComment_KeyUp;
            txtComment.Validated += txtComment_Validated;
            lblComment = new System.Windows.Forms.Label();
            tlpSummaryTop = new System.Windows.Forms.TableLayoutPanel();
            pnlSummaryLeft = new System.Windows.Forms.Panel();
            txtTestStart = new System.Windows.Forms.TextBox();
            txtTestStart.KeyUp += txtTestStart_KeyUp;
            txtTestStart.Validated += txtTestStart_Validated;
            txtTestStart.Validating += txtTestStart_Validating;
            lblTestStart = new System.Windows.Forms.Label();
            txtTestNumber = new System.Windows.Forms.TextBox();
            txtTestNumber.KeyUp += txtTestNumber_KeyUp;
            txtTestNumber.Validated += txtTestNumber_Validated;
            txtUSP = new System.Windows.Forms.TextBox();
            lblTestNumber = new System.Windows.Forms.Label();
            lblUSP = new System.Windows.Forms.Label();
            pnlSummaryRight = new System.Windows.Forms.Panel();
            txtTestEnd = new System.Windows.Forms.TextBox();
            txtTestEnd.KeyUp += txtTestEnd_KeyUp;
            txtTestEnd.Validated += txtTestEnd_Validated;
            txtTestEnd.Validating += txtTestEnd_Validating;
            lblTestEnd = new System.Windows.Forms.Label();
            txtMID = new System.Windows.Forms.TextBox();
            lblMID = new System.Windows.Forms.Label();
            fraBaseData = new System.Windows.Forms.GroupBox();
            tlpBaseData = new System.Windows.Forms.TableLayoutPanel();
            fraExlusions = new System.Windows.Forms.GroupBox();
            tlpExclusions = new System.Windows.Forms.TableLayoutPanel();
            pnlLowLoad = new System.Windows.Forms.Panel();
            txtLowLoad = new System.Windows.Forms.TextBox();
            txtLowLoad.KeyUp += txtLowLoad_KeyUp;
            txtLowLoad.Validated += txtLowLoad_Validated;
            txtLowLoad.Validating += txtLowLoad_Validating;
            lblLowLoad = new System.Windows.Forms.Label();
            pnlRamping = new System.Windows.Forms.Panel();
            txtRamping = new System.Windows.Forms.TextBox();
            txtRamping.KeyUp += txtRamping_KeyUp;
            txtRamping.Validated += txtRamping_Validated;
            txtRamping.Validating += txtRamping_Validating;
            lblRamping = new System.Windows.Forms.Label();
            pnlCoFire = new System.Windows.Forms.Panel();
            txtCoFire = new System.Windows.Forms.TextBox();
            txtCoFire.KeyUp += txtCoFire_KeyUp;
            txtCoFire.Validated += txtCoFire_Validated;
            txtCoFire.Validating += txtCoFire_Validating;
            lblCoFire = new System.Windows.Forms.Label();
            tlpDataTop = new System.Windows.Forms.TableLayoutPanel();
            pnlDataTopLeft = new System.Windows.Forms.Panel();
            txtBaselineFTLRatio = new System.Windows.Forms.TextBox();
            txtBaselineFTLRatio.KeyUp += txtBaselineFTLRatio_KeyUp;
            txtBaselineFTLRatio.Validated += txtBaselineFTLRatio_Validated;
            txtBaselineFTLRatio.Validating += txtBaselineFTLRatio_Validating;
            txtFuel = new System.Windows.Forms.TextBox();
            txtFuel.KeyUp += txtFuel_KeyUp;
            txtFuel.Validated += txtFuel_Validated;
            txtFuel.Validating += txtFuel_Validating;
            txtLoad = new System.Windows.Forms.TextBox();
            txtLoad.KeyUp += txtLoad_KeyUp;
            txtLoad.Validated += txtLoad_Validated;
            txtLoad.Validating += txtLoad_Validating;
            txtAccuracyID = new System.Windows.Forms.TextBox();
            txtAccuracyID.KeyUp += txtAccuracyID_KeyUp;
            txtAccuracyID.Validated += txtAccuracyID_Validated;
            cmbFuelUOM = new System.Windows.Forms.ComboBox();
            cmbFuelUOM.SelectedIndexChanged += cmbFuelUOM_SelectedIndexChanged;
            cmbFuelUOM.Validated += cmbFuelUOM_Validated;
            cmbFuelUOM.Validating += cmbFuelUOM_Validating;
            lblBaselineFTLRatio = new System.Windows.Forms.Label();
            lblFuelUOM = new System.Windows.Forms.Label();
            lblFuel = new System.Windows.Forms.Label();
            lblLoad = new System.Windows.Forms.Label();
            lblAccuracyID = new System.Windows.Forms.Label();
            pnlDataTopRight = new System.Windows.Forms.Panel();
            txtBaselineGHR = new System.Windows.Forms.TextBox();
            txtBaselineGHR.KeyUp += txtBaselineGHR_KeyUp;
            txtBaselineGHR.Validated += txtBaselineGHR_Validated;
            txtBaselineGHR.Validating += txtBaselineGHR_Validating;
            txtHeatRate = new System.Windows.Forms.TextBox();
            txtHeatRate.KeyUp += txtHeatRate_KeyUp;
            txtHeatRate.Validated += txtHeatRate_Validated;
            txtHeatRate.Validating += txtHeatRate_Validating;
            txtPEIID = new System.Windows.Forms.TextBox();
            txtPEIID.KeyUp += txtPEIID_KeyUp;
            txtPEIID.Validated += txtPEIID_Validated;
            cmbHeatRateUOM = new System.Windows.Forms.ComboBox();
            cmbHeatRateUOM.SelectedIndexChanged += cmbHeatRateUOM_SelectedIndexChanged;
            cmbHeatRateUOM.Validated += cmbHeatRateUOM_Validated;
            cmbHeatRateUOM.Validating += cmbHeatRateUOM_Validating;
            lblBaselineGHR = new System.Windows.Forms.Label();
            lblHeatRateUOM = new System.Windows.Forms.Label();
            lblHeatRate = new System.Windows.Forms.Label();
            lblPEIID = new System.Windows.Forms.Label();
            ErrorProvider1 = new System.Windows.Forms.ErrorProvider(components);
            fraFFTL.SuspendLayout();
            tlpFFTL.SuspendLayout();
            fraSummary.SuspendLayout();
            tlpSummary.SuspendLayout();
            pnlSummaryBottom.SuspendLayout();
            tlpSummaryTop.SuspendLayout();
            pnlSummaryLeft.SuspendLayout();
            pnlSummaryRight.SuspendLayout();
            fraBaseData.SuspendLayout();
            tlpBaseData.SuspendLayout();
            fraExlusions.SuspendLayout();
            tlpExclusions.SuspendLayout();
            pnlLowLoad.SuspendLayout();
            pnlRamping.SuspendLayout();
            pnlCoFire.SuspendLayout();
            tlpDataTop.SuspendLayout();
            pnlDataTopLeft.SuspendLayout();
            pnlDataTopRight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)ErrorProvider1).BeginInit();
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
            fraFFTL.Size = new System.Drawing.Size(510, 401);
            fraFFTL.TabIndex = 0;
            fraFFTL.TabStop = false;
            //
            // tlpFFTL
            //
            tlpFFTL.ColumnCount = 1;
            tlpFFTL.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpFFTL.Controls.Add(fraSummary, 0, 0);
            tlpFFTL.Controls.Add(fraBaseData, 0, 1);
            tlpFFTL.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpFFTL.Location = new System.Drawing.Point(2, 15);
            tlpFFTL.Margin = new System.Windows.Forms.Padding(0);
            tlpFFTL.Name = "tlpFFTL";
            tlpFFTL.Padding = new System.Windows.Forms.Padding(3);
            tlpFFTL.RowCount = 2;
            tlpFFTL.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 37.73585f));
            tlpFFTL.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 62.26415f));
            tlpFFTL.Size = new System.Drawing.Size(506, 384);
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
            fraSummary.Size = new System.Drawing.Size(494, 142);
            fraSummary.TabIndex = 0;
            fraSummary.TabStop = false;
            fraSummary.Text = "Summary";
            //
            // tlpSummary
            //
            tlpSummary.ColumnCount = 1;
            tlpSummary.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpSummary.Controls.Add(pnlSummaryBottom, 0, 1);
            tlpSummary.Controls.Add(tlpSummaryTop, 0, 0);
            tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpSummary.Location = new System.Drawing.Point(2, 15);
            tlpSummary.Margin = new System.Windows.Forms.Padding(0);
            tlpSummary.Name = "tlpSummary";
            tlpSummary.Padding = new System.Windows.Forms.Padding(2);
            tlpSummary.RowCount = 2;
            tlpSummary.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 78f));
            tlpSummary.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpSummary.Size = new System.Drawing.Size(490, 125);
            tlpSummary.TabIndex = 0;
            //
            // pnlSummaryBottom
            //
            pnlSummaryBottom.Controls.Add(txtComment);
            pnlSummaryBottom.Controls.Add(lblComment);
            pnlSummaryBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryBottom.Location = new System.Drawing.Point(2, 80);
            pnlSummaryBottom.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryBottom.Name = "pnlSummaryBottom";
            pnlSummaryBottom.Size = new System.Drawing.Size(486, 43);
            pnlSummaryBottom.TabIndex = 2;
            //
            // txtComment
            //
            txtComment.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtComment.Location = new System.Drawing.Point(63, 6);
            txtComment.MaxLength = 1000;
            txtComment.Multiline = true;
            txtComment.Name = "txtComment";
            txtComment.Size = new System.Drawing.Size(420, 34);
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
            // tlpSummaryTop
            //
            tlpSummaryTop.ColumnCount = 2;
            tlpSummaryTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpSummaryTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpSummaryTop.Controls.Add(pnlSummaryLeft, 0, 0);
            tlpSummaryTop.Controls.Add(pnlSummaryRight, 1, 0);
            tlpSummaryTop.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpSummaryTop.Location = new System.Drawing.Point(2, 2);
            tlpSummaryTop.Margin = new System.Windows.Forms.Padding(0);
            tlpSummaryTop.Name = "tlpSummaryTop";
            tlpSummaryTop.RowCount = 1;
            tlpSummaryTop.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpSummaryTop.Size = new System.Drawing.Size(486, 78);
            tlpSummaryTop.TabIndex = 0;
            //
            // pnlSummaryLeft
            //
            pnlSummaryLeft.Controls.Add(txtTestStart);
            pnlSummaryLeft.Controls.Add(lblTestStart);
            pnlSummaryLeft.Controls.Add(txtTestNumber);
            pnlSummaryLeft.Controls.Add(txtUSP);
            pnlSummaryLeft.Controls.Add(lblTestNumber);
            pnlSummaryLeft.Controls.Add(lblUSP);
            pnlSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryLeft.Location = new System.Drawing.Point(0, 0);
            pnlSummaryLeft.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryLeft.Name = "pnlSummaryLeft";
            pnlSummaryLeft.Size = new System.Drawing.Size(243, 78);
            pnlSummaryLeft.TabIndex = 0;
            //
            // txtTestStart
            //
            txtTestStart.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtTestStart.Location = new System.Drawing.Point(84, 51);
            txtTestStart.Name = "txtTestStart";
            txtTestStart.Size = new System.Drawing.Size(150, 20);
            txtTestStart.TabIndex = 12;
            //
            // lblTestStart
            //
            lblTestStart.AutoSize = true;
            lblTestStart.Location = new System.Drawing.Point(3, 54);
            lblTestStart.Name = "lblTestStart";
            lblTestStart.Size = new System.Drawing.Size(75, 13);
            lblTestStart.TabIndex = 11;
            lblTestStart.Text = "Baseline Start:";
            //
            // txtTestNumber
            //
            txtTestNumber.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtTestNumber.Location = new System.Drawing.Point(84, 28);
            txtTestNumber.Name = "txtTestNumber";
            txtTestNumber.Size = new System.Drawing.Size(150, 20);
            txtTestNumber.TabIndex = 10;
            //
            // txtUSP
            //
            txtUSP.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtUSP.Location = new System.Drawing.Point(84, 6);
            txtUSP.Name = "txtUSP";
            txtUSP.ReadOnly = true;
            txtUSP.Size = new System.Drawing.Size(150, 20);
            txtUSP.TabIndex = 9;
            //
            // lblTestNumber
            //
            lblTestNumber.AutoSize = true;
            lblTestNumber.Location = new System.Drawing.Point(3, 31);
            lblTestNumber.Name = "lblTestNumber";
            lblTestNumber.Size = new System.Drawing.Size(71, 13);
            lblTestNumber.TabIndex = 8;
            lblTestNumber.Text = "Test Number:";
            //
            // lblUSP
            //
            lblUSP.AutoSize = true;
            lblUSP.Location = new System.Drawing.Point(3, 9);
            lblUSP.Name = "lblUSP";
            lblUSP.Size = new System.Drawing.Size(69, 13);
            lblUSP.TabIndex = 7;
            lblUSP.Text = "Unit/Pipe ID:";
            //
            // pnlSummaryRight
            //
            pnlSummaryRight.Controls.Add(txtTestEnd);
            pnlSummaryRight.Controls.Add(lblTestEnd);
            pnlSummaryRight.Controls.Add(txtMID);
            pnlSummaryRight.Controls.Add(lblMID);
            pnlSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlSummaryRight.Location = new System.Drawing.Point(243, 0);
            pnlSummaryRight.Margin = new System.Windows.Forms.Padding(0);
            pnlSummaryRight.Name = "pnlSummaryRight";
            pnlSummaryRight.Size = new System.Drawing.Size(243, 78);
            pnlSummaryRight.TabIndex = 1;
            //
            // txtTestEnd
            //
            txtTestEnd.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtTestEnd.Location = new System.Drawing.Point(82, 51);
            txtTestEnd.Name = "txtTestEnd";
            txtTestEnd.Size = new System.Drawing.Size(152, 20);
            txtTestEnd.TabIndex = 8;
            //
            // lblTestEnd
            //
            lblTestEnd.AutoSize = true;
            lblTestEnd.Location = new System.Drawing.Point(3, 54);
            lblTestEnd.Name = "lblTestEnd";
            lblTestEnd.Size = new System.Drawing.Size(80, 13);
            lblTestEnd.TabIndex = 7;
            lblTestEnd.Text = "Baseline Finish:";
            //
            // txtMID
            //
            txtMID.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtMID.Location = new System.Drawing.Point(82, 6);
            txtMID.Name = "txtMID";
            txtMID.ReadOnly = true;
            txtMID.Size = new System.Drawing.Size(152, 20);
            txtMID.TabIndex = 6;
            //
            // lblMID
            //
            lblMID.AutoSize = true;
            lblMID.Location = new System.Drawing.Point(3, 9);
            lblMID.Name = "lblMID";
            lblMID.Size = new System.Drawing.Size(58, 13);
            lblMID.TabIndex = 5;
            lblMID.Text = "System ID:";
            //
            // fraBaseData
            //
            fraBaseData.Controls.Add(tlpBaseData);
            fraBaseData.Dock = System.Windows.Forms.DockStyle.Fill;
            fraBaseData.Location = new System.Drawing.Point(6, 148);
            fraBaseData.Name = "fraBaseData";
            fraBaseData.Size = new System.Drawing.Size(494, 230);
            fraBaseData.TabIndex = 1;
            fraBaseData.TabStop = false;
            fraBaseData.Text = "Baseline";
            //
            // tlpBaseData
            //
            tlpBaseData.ColumnCount = 1;
            tlpBaseData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpBaseData.Controls.Add(fraExlusions, 0, 1);
            tlpBaseData.Controls.Add(tlpDataTop, 0, 0);
            tlpBaseData.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpBaseData.Location = new System.Drawing.Point(3, 16);
            tlpBaseData.Name = "tlpBaseData";
            tlpBaseData.RowCount = 2;
            tlpBaseData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127f));
            tlpBaseData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpBaseData.Size = new System.Drawing.Size(488, 211);
            tlpBaseData.TabIndex = 1;
            //
            // fraExlusions
            //
            fraExlusions.Controls.Add(tlpExclusions);
            fraExlusions.Dock = System.Windows.Forms.DockStyle.Fill;
            fraExlusions.Location = new System.Drawing.Point(3, 130);
            fraExlusions.Name = "fraExlusions";
            fraExlusions.Size = new System.Drawing.Size(482, 78);
            fraExlusions.TabIndex = 0;
            fraExlusions.TabStop = false;
            fraExlusions.Text = "Exclusions";
            //
            // tlpExclusions
            //
            tlpExclusions.ColumnCount = 3;
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333f));
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333f));
            tlpExclusions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333f));
            tlpExclusions.Controls.Add(pnlLowLoad, 2, 0);
            tlpExclusions.Controls.Add(pnlRamping, 1, 0);
            tlpExclusions.Controls.Add(pnlCoFire, 0, 0);
            tlpExclusions.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpExclusions.Location = new System.Drawing.Point(3, 16);
            tlpExclusions.Name = "tlpExclusions";
            tlpExclusions.RowCount = 1;
            tlpExclusions.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100f));
            tlpExclusions.Size = new System.Drawing.Size(476, 59);
            tlpExclusions.TabIndex = 0;
            //
            // pnlLowLoad
            //
            pnlLowLoad.Controls.Add(txtLowLoad);
            pnlLowLoad.Controls.Add(lblLowLoad);
            pnlLowLoad.Location = new System.Drawing.Point(316, 0);
            pnlLowLoad.Margin = new System.Windows.Forms.Padding(0);
            pnlLowLoad.Name = "pnlLowLoad";
            pnlLowLoad.Size = new System.Drawing.Size(132, 38);
            pnlLowLoad.TabIndex = 3;
            //
            // txtLowLoad
            //
            txtLowLoad.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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
            // pnlRamping
            //
            pnlRamping.Controls.Add(txtRamping);
            pnlRamping.Controls.Add(lblRamping);
            pnlRamping.Location = new System.Drawing.Point(158, 0);
            pnlRamping.Margin = new System.Windows.Forms.Padding(0);
            pnlRamping.Name = "pnlRamping";
            pnlRamping.Size = new System.Drawing.Size(131, 38);
            pnlRamping.TabIndex = 2;
            //
            // txtRamping
            //
            txtRamping.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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
            // pnlCoFire
            //
            pnlCoFire.Controls.Add(txtCoFire);
            pnlCoFire.Controls.Add(lblCoFire);
            pnlCoFire.Location = new System.Drawing.Point(0, 0);
            pnlCoFire.Margin = new System.Windows.Forms.Padding(0);
            pnlCoFire.Name = "pnlCoFire";
            pnlCoFire.Size = new System.Drawing.Size(131, 38);
            pnlCoFire.TabIndex = 1;
            //
            // txtCoFire
            //
            txtCoFire.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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
            // tlpDataTop
            //
            tlpDataTop.ColumnCount = 2;
            tlpDataTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpDataTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpDataTop.Controls.Add(pnlDataTopLeft, 0, 0);
            tlpDataTop.Controls.Add(pnlDataTopRight, 1, 0);
            tlpDataTop.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpDataTop.Location = new System.Drawing.Point(3, 3);
            tlpDataTop.Name = "tlpDataTop";
            tlpDataTop.RowCount = 1;
            tlpDataTop.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50f));
            tlpDataTop.Size = new System.Drawing.Size(482, 121);
            tlpDataTop.TabIndex = 1;
            //
            // pnlDataTopLeft
            //
            pnlDataTopLeft.Controls.Add(txtBaselineFTLRatio);
            pnlDataTopLeft.Controls.Add(txtFuel);
            pnlDataTopLeft.Controls.Add(txtLoad);
            pnlDataTopLeft.Controls.Add(txtAccuracyID);
            pnlDataTopLeft.Controls.Add(cmbFuelUOM);
            pnlDataTopLeft.Controls.Add(lblBaselineFTLRatio);
            pnlDataTopLeft.Controls.Add(lblFuelUOM);
            pnlDataTopLeft.Controls.Add(lblFuel);
            pnlDataTopLeft.Controls.Add(lblLoad);
            pnlDataTopLeft.Controls.Add(lblAccuracyID);
            pnlDataTopLeft.Location = new System.Drawing.Point(0, 0);
            pnlDataTopLeft.Margin = new System.Windows.Forms.Padding(0);
            pnlDataTopLeft.Name = "pnlDataTopLeft";
            pnlDataTopLeft.Size = new System.Drawing.Size(241, 121);
            pnlDataTopLeft.TabIndex = 0;
            //
            // txtBaselineFTLRatio
            //
            txtBaselineFTLRatio.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtBaselineFTLRatio.Location = new System.Drawing.Point(108, 70);
            txtBaselineFTLRatio.Name = "txtBaselineFTLRatio";
            txtBaselineFTLRatio.Size = new System.Drawing.Size(130, 20);
            txtBaselineFTLRatio.TabIndex = 9;
            //
            // txtFuel
            //
            txtFuel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtFuel.Location = new System.Drawing.Point(108, 48);
            txtFuel.Name = "txtFuel";
            txtFuel.Size = new System.Drawing.Size(130, 20);
            txtFuel.TabIndex = 8;
            //
            // txtLoad
            //
            txtLoad.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtLoad.Location = new System.Drawing.Point(108, 26);
            txtLoad.Name = "txtLoad";
            txtLoad.Size = new System.Drawing.Size(130, 20);
            txtLoad.TabIndex = 7;
            //
            // txtAccuracyID
            //
            txtAccuracyID.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtAccuracyID.Location = new System.Drawing.Point(108, 3);
            txtAccuracyID.Name = "txtAccuracyID";
            txtAccuracyID.Size = new System.Drawing.Size(130, 20);
            txtAccuracyID.TabIndex = 6;
            //
            // cmbFuelUOM
            //
            cmbFuelUOM.FormattingEnabled = true;
            cmbFuelUOM.Location = new System.Drawing.Point(108, 96);
            cmbFuelUOM.Name = "cmbFuelUOM";
            cmbFuelUOM.Size = new System.Drawing.Size(64, 21);
            cmbFuelUOM.TabIndex = 5;
            //
            // lblBaselineFTLRatio
            //
            lblBaselineFTLRatio.AutoSize = true;
            lblBaselineFTLRatio.Location = new System.Drawing.Point(1, 73);
            lblBaselineFTLRatio.Name = "lblBaselineFTLRatio";
            lblBaselineFTLRatio.Size = new System.Drawing.Size(106, 13);
            lblBaselineFTLRatio.TabIndex = 4;
            lblBaselineFTLRatio.Text = "Baseline FFTL Ratio:";
            //
            // lblFuelUOM
            //
            lblFuelUOM.AutoSize = true;
            lblFuelUOM.Location = new System.Drawing.Point(1, 99);
            lblFuelUOM.Name = "lblFuelUOM";
            lblFuelUOM.Size = new System.Drawing.Size(106, 13);
            lblFuelUOM.TabIndex = 3;
            lblFuelUOM.Text = "Baseline FFTL UOM:";
            //
            // lblFuel
            //
            lblFuel.AutoSize = true;
            lblFuel.Location = new System.Drawing.Point(1, 51);
            lblFuel.Name = "lblFuel";
            lblFuel.Size = new System.Drawing.Size(52, 13);
            lblFuel.TabIndex = 2;
            lblFuel.Text = "Fuel Avg:";
            //
            // lblLoad
            //
            lblLoad.AutoSize = true;
            lblLoad.Location = new System.Drawing.Point(1, 29);
            lblLoad.Name = "lblLoad";
            lblLoad.Size = new System.Drawing.Size(56, 13);
            lblLoad.TabIndex = 1;
            lblLoad.Text = "Load Avg:";
            //
            // lblAccuracyID
            //
            lblAccuracyID.AutoSize = true;
            lblAccuracyID.Location = new System.Drawing.Point(1, 6);
            lblAccuracyID.Name = "lblAccuracyID";
            lblAccuracyID.Size = new System.Drawing.Size(93, 13);
            lblAccuracyID.TabIndex = 0;
            lblAccuracyID.Text = "Accuracy Test ID:";
            //
            // pnlDataTopRight
            //
            pnlDataTopRight.Controls.Add(txtBaselineGHR);
            pnlDataTopRight.Controls.Add(txtHeatRate);
            pnlDataTopRight.Controls.Add(txtPEIID);
            pnlDataTopRight.Controls.Add(cmbHeatRateUOM);
            pnlDataTopRight.Controls.Add(lblBaselineGHR);
            pnlDataTopRight.Controls.Add(lblHeatRateUOM);
            pnlDataTopRight.Controls.Add(lblHeatRate);
            pnlDataTopRight.Controls.Add(lblPEIID);
            pnlDataTopRight.Location = new System.Drawing.Point(241, 0);
            pnlDataTopRight.Margin = new System.Windows.Forms.Padding(0);
            pnlDataTopRight.Name = "pnlDataTopRight";
            pnlDataTopRight.Size = new System.Drawing.Size(241, 121);
            pnlDataTopRight.TabIndex = 1;
            //
            // txtBaselineGHR
            //
            txtBaselineGHR.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtBaselineGHR.Location = new System.Drawing.Point(112, 70);
            txtBaselineGHR.Name = "txtBaselineGHR";
            txtBaselineGHR.Size = new System.Drawing.Size(126, 20);
            txtBaselineGHR.TabIndex = 10;
            //
            // txtHeatRate
            //
            txtHeatRate.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtHeatRate.Location = new System.Drawing.Point(112, 48);
            txtHeatRate.Name = "txtHeatRate";
            txtHeatRate.Size = new System.Drawing.Size(126, 20);
            txtHeatRate.TabIndex = 9;
            //
            // txtPEIID
            //
            txtPEIID.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            txtPEIID.Location = new System.Drawing.Point(112, 3);
            txtPEIID.Name = "txtPEIID";
            txtPEIID.Size = new System.Drawing.Size(126, 20);
            txtPEIID.TabIndex = 8;
            //
            // cmbHeatRateUOM
            //
            cmbHeatRateUOM.FormattingEnabled = true;
            cmbHeatRateUOM.Location = new System.Drawing.Point(112, 96);
            cmbHeatRateUOM.Name = "cmbHeatRateUOM";
            cmbHeatRateUOM.Size = new System.Drawing.Size(64, 21);
            cmbHeatRateUOM.TabIndex = 7;
            //
            // lblBaselineGHR
            //
            lblBaselineGHR.AutoSize = true;
            lblBaselineGHR.Location = new System.Drawing.Point(3, 73);
            lblBaselineGHR.Name = "lblBaselineGHR";
            lblBaselineGHR.Size = new System.Drawing.Size(77, 13);
            lblBaselineGHR.TabIndex = 6;
            lblBaselineGHR.Text = "Baseline GHR:";
            //
            // lblHeatRateUOM
            //
            lblHeatRateUOM.AutoSize = true;
            lblHeatRateUOM.Location = new System.Drawing.Point(3, 99);
            lblHeatRateUOM.Name = "lblHeatRateUOM";
            lblHeatRateUOM.Size = new System.Drawing.Size(105, 13);
            lblHeatRateUOM.TabIndex = 5;
            lblHeatRateUOM.Text = "Baseline GHR UOM:";
            //
            // lblHeatRate
            //
            lblHeatRate.AutoSize = true;
            lblHeatRate.Location = new System.Drawing.Point(3, 54);
            lblHeatRate.Name = "lblHeatRate";
            lblHeatRate.Size = new System.Drawing.Size(81, 13);
            lblHeatRate.TabIndex = 4;
            lblHeatRate.Text = "Heat Rate Avg:";
            //
            // lblPEIID
            //
            lblPEIID.AutoSize = true;
            lblPEIID.Location = new System.Drawing.Point(3, 6);
            lblPEIID.Name = "lblPEIID";
            lblPEIID.Size = new System.Drawing.Size(65, 13);
            lblPEIID.TabIndex = 0;
            lblPEIID.Text = "PEI Test ID:";
            //
            // ErrorProvider1
            //
            ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
            ErrorProvider1.ContainerControl = this;
            ErrorProvider1.Icon = (System.Drawing.Icon)resources.GetObject("ErrorProvider1.Icon");
            //
            // FFTLBaseline
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(fraFFTL);
            Name = "FFTLBase";
            Size = new System.Drawing.Size(510, 401);
            fraFFTL.ResumeLayout(false);
            tlpFFTL.ResumeLayout(false);
            fraSummary.ResumeLayout(false);
            tlpSummary.ResumeLayout(false);
            pnlSummaryBottom.ResumeLayout(false);
            pnlSummaryBottom.PerformLayout();
            tlpSummaryTop.ResumeLayout(false);
            pnlSummaryLeft.ResumeLayout(false);
            pnlSummaryLeft.PerformLayout();
            pnlSummaryRight.ResumeLayout(false);
            pnlSummaryRight.PerformLayout();
            fraBaseData.ResumeLayout(false);
            tlpBaseData.ResumeLayout(false);
            fraExlusions.ResumeLayout(false);
            tlpExclusions.ResumeLayout(false);
            pnlLowLoad.ResumeLayout(false);
            pnlLowLoad.PerformLayout();
            pnlRamping.ResumeLayout(false);
            pnlRamping.PerformLayout();
            pnlCoFire.ResumeLayout(false);
            pnlCoFire.PerformLayout();
            tlpDataTop.ResumeLayout(false);
            pnlDataTopLeft.ResumeLayout(false);
            pnlDataTopLeft.PerformLayout();
            pnlDataTopRight.ResumeLayout(false);
            pnlDataTopRight.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)ErrorProvider1).EndInit();
            ResumeLayout(false);
        }
    }
}
