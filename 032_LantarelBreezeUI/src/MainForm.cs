/*
 * Hosts a task-panel shell: the left BreezeTaskPanel raises item clicks, and the handler maps each
 * action onto one control docked inside WorkspacePanel, after hiding every other workspace
 * control. Picking a DAHS id and then a QFU calls UpdateQFURelatedStuff, which throws away the
 * shared per-QFU state and rebuilds it: the lazily created mDBILMain, the mDI instance, the
 * deserialized monitoring plan in mMPWrapper, and the "Loaded" tags on the editors. It then
 * enables task groups according to the monitor methods found in the plan. Most actions read
 * mSelectedQFU and mMPWrapper without checking them, so they rely on that rebuild having succeeded
 * first. Messages from two static event sources and from IRaiseMsg callers are marshalled to the
 * UI thread and appended to a separate MessageWindow.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using C7mCommonUI;
using C7mDBIL;
using C7mDI;
using C7mMsgs;
using ZaltaDex;
using Lantarel.Breeze.EmissionsMain;
using Lantarel.Breeze.General;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.UI.DocManagement;
using Lantarel.Breeze.UI.Editors.CalibrationData;
using Lantarel.Breeze.UI.Editors.HourlyData;
using Lantarel.Breeze.UI.Editors.LTFF;
using Lantarel.Breeze.UI.Editors.QA;
using Lantarel.Breeze.UI.Editors.SimpleXML;
using Lantarel.Breeze.UI.Properties;
using Lantarel.Breeze.UI.UserSettings;
using Lantarel.Common.General;
using Microsoft.VisualBasic;

namespace Lantarel.Breeze.UI
{
    /// <summary>
    /// The form implements IRaiseMsg so that other components can post text into its message
    /// window. Its fields split into per-QFU state, QA editors created in code, and designer-built
    /// controls.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class MainForm : System.Windows.Forms.Form, IRaiseMsg
    {
        // >>> GET ICON ATTRIBUTION IS CODED TO USE THIS CONSTANT <<<
        private const string cIconAttribution = "Selected icon(s) from icons8.com. Selected icon(s) made by Freepik from www.flaticon.com.";

        /// <summary>
        /// Zero means no DAHS id has been chosen yet, so the next GetCedarDahsId call checks the
        /// command line first. It is also written back to zero when the DAHS picker is cancelled.
        /// </summary>
        private int mSelectedCedarDahsId;
        /// <summary>
        /// Stays null until the QFU dialog returns a selection. Most task handlers, DbilMain and
        /// GetQACertEmissionOptions read it without a null check.
        /// </summary>
        private UserQFU mSelectedQFU;
        /// <summary>
        /// Created by UpdateQFURelatedStuff only after the monitoring plan has loaded. It is
        /// disposed and set to null each time the QFU changes, and is passed to the editors'
        /// LoadData calls and to InputOptionsPlusDI.
        /// </summary>
        private C7mDI.DI1Main mDI;
        /// <summary>
        /// Built lazily by DbilMain from the current QFU's connection strings.
        /// UpdateQFURelatedStuff disposes it and sets it to null, so the next DbilMain call builds
        /// a new one for the new selection.
        /// </summary>
        private C7mDBIL.Main mDBILMain;
        /// <summary>
        /// Holds the monitoring plan deserialized for the current QFU. Its RawMP is handed to every
        /// QA editor, to the evaluators and to the hourly, calibration, LTFF and TTTT editors.
        /// </summary>
        private MonitoringPlanWrapper mMPWrapper;
        /// <summary>
        /// These eight editors are created once in the constructor rather than by the designer.
        /// They live across QFU changes, and UpdateQFURelatedStuff re-runs their Setup with the new
        /// plan and options.
        /// </summary>
        private EditorLinearity mctrlLinearityEditor;
        private EditorSFTLCheck mctrlSFTLCheckEditor;
        private EditorSFTLReference mctrlSFTLRefEditor;
        private EditorFFTLTest mctrlFFTLTestEditor;
        private EditorFFTLBaseline mctrlFFTLBaselineEditor;
        private EditorRATA mctrlRATAEditor;
        private UnitLoadEvaluator mctrlLoadEvaluator;
        private RangeEvaluator mctrlRangeEvaluator;
        /// <summary>
        /// Guards Main_Shown so the QFU prompt appears only on the first Shown event.
        /// </summary>
        private bool _Main_Shown_firstCallDone;
        /// <summary>
        /// Created before InitializeComponent, so it already exists when the message events are
        /// wired and the first messages arrive. Dispose closes it and sets it to null, after which
        /// RaiseMsg drops messages.
        /// </summary>
        private MessageWindow mMsgWindow;

        /// <summary>
        /// Designer container, disposed in Dispose when disposing is true.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.SplitContainer MainSplitContainer;
        private System.Windows.Forms.Panel WorkspacePanel;
        /// <summary>
        /// Shown by task actions that have no editor in this form.
        /// </summary>
        private System.Windows.Forms.Label lblNotImplemented;
        private TitlePanel TitlePanel1;
        private BreezeTaskPanel BreezeTaskPanel1;
        private UnitSettingsEditor UnitSettingsEditor1;
        private DocManager DocManager1;
        /// <summary>
        /// Its Visible state decides whether pending hourly edits must be saved before the handler
        /// switches to another task.
        /// </summary>
        private HourlyDataEditor ConflictEditor1;
        internal EmissionsGeneratorUI EmissionsGeneratorUI1;
        internal XMLGridEditor XmlGridEditor1;
        private System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem FileToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem ExitToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem ToolsToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem HelpToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem AboutToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem MessagesToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem ViewXMLFileInTreeGridToolStripMenuItem;
        internal QAGeneratorUI QaGeneratorUI1;
        private System.Windows.Forms.OpenFileDialog OpenXMLFileDialog;
        internal System.ComponentModel.BackgroundWorker BackgroundWorkerQualifications;
        internal QualificationPercentUpdateUI QualificationPercentUpdateUI1;
        internal CalibrationDataEditor CalibrationDataEditor1;
        internal LTFFEditor LTFFEditor1;
        internal SubpartTTTTEditor SubpartTTTTUnitsEditor;

        /// <summary>
        /// Wires the message sources and then adds the code-built editors. InitializeComponent must
        /// run before the editors are added, because WorkspacePanel is created there.
        /// </summary>
        public MainForm()
        {
            // The message window must exist before any message can arrive through the handlers
            // subscribed below.
            mMsgWindow = new MessageWindow();

            // This call is required by the designer.
            InitializeComponent();

            // Both static events end in RaiseMsg. The first uses the Common.General severity
            // values and the second uses the MsgEventArgs error flags.
            MessageRaising.LantarelMessage += LantarelMessageEventHandler;
            MsgRaising.LantarelMsg += C7MessageHandler;

            // Each code-built editor follows the same pattern: add it to WorkspacePanel, dock it
            // to fill, and hide it. Because it is a WorkspacePanel child,
            // MakeAllWorkspaceControlsNotVisible hides it along with the designer controls.
            mctrlLinearityEditor = new EditorLinearity();
            WorkspacePanel.Controls.Add(mctrlLinearityEditor);
            mctrlLinearityEditor.Dock = DockStyle.Fill;
            mctrlLinearityEditor.Visible = false;

            mctrlSFTLCheckEditor = new EditorSFTLCheck();
            WorkspacePanel.Controls.Add(mctrlSFTLCheckEditor);
            mctrlSFTLCheckEditor.Dock = DockStyle.Fill;
            mctrlSFTLCheckEditor.Visible = false;

            mctrlSFTLRefEditor = new EditorSFTLReference();
            WorkspacePanel.Controls.Add(mctrlSFTLRefEditor);
            mctrlSFTLRefEditor.Dock = DockStyle.Fill;
            mctrlSFTLRefEditor.Visible = false;

            mctrlFFTLTestEditor = new EditorFFTLTest();
            WorkspacePanel.Controls.Add(mctrlFFTLTestEditor);
            mctrlFFTLTestEditor.Dock = DockStyle.Fill;
            mctrlFFTLTestEditor.Visible = false;

            mctrlFFTLBaselineEditor = new EditorFFTLBaseline();
            WorkspacePanel.Controls.Add(mctrlFFTLBaselineEditor);
            mctrlFFTLBaselineEditor.Dock = DockStyle.Fill;
            mctrlFFTLBaselineEditor.Visible = false;

            mctrlRATAEditor = new EditorRATA();
            WorkspacePanel.Controls.Add(mctrlRATAEditor);
            mctrlRATAEditor.Dock = DockStyle.Fill;
            mctrlRATAEditor.Visible = false;

            // The load and range evaluators get the same Setup as the QA editors, but they add
            // nothing to the GenerateRATAs test list.
            mctrlLoadEvaluator = new UnitLoadEvaluator();
            WorkspacePanel.Controls.Add(mctrlLoadEvaluator);
            mctrlLoadEvaluator.Dock = DockStyle.Fill;
            mctrlLoadEvaluator.Visible = false;

            mctrlRangeEvaluator = new RangeEvaluator();
            WorkspacePanel.Controls.Add(mctrlRangeEvaluator);
            mctrlRangeEvaluator.Dock = DockStyle.Fill;
            mctrlRangeEvaluator.Visible = false;
        }

        /// <summary>
        /// The finalizer detaches the code-built editors from WorkspacePanel and clears the fields
        /// that referenced them.
        /// </summary>
        ~MainForm()
        {
            WorkspacePanel.Controls.Remove(mctrlLinearityEditor);
            WorkspacePanel.Controls.Remove(mctrlSFTLCheckEditor);
            WorkspacePanel.Controls.Remove(mctrlSFTLRefEditor);
            WorkspacePanel.Controls.Remove(mctrlFFTLTestEditor);
            WorkspacePanel.Controls.Remove(mctrlFFTLBaselineEditor);
            WorkspacePanel.Controls.Remove(mctrlRATAEditor);
            WorkspacePanel.Controls.Remove(mctrlLoadEvaluator);
            WorkspacePanel.Controls.Remove(mctrlRangeEvaluator);

            mctrlLinearityEditor = null;
            mctrlSFTLCheckEditor = null;
            mctrlSFTLRefEditor = null;
            mctrlFFTLTestEditor = null;
            mctrlFFTLBaselineEditor = null;
            mctrlRATAEditor = null;
            mctrlLoadEvaluator = null;
            mctrlRangeEvaluator = null;
        }

        /// <summary>
        /// Shown can be raised again, so the flag limits the startup prompt to one time.
        /// </summary>
        private void Main_Shown(object sender, EventArgs e)
        {
            if (!_Main_Shown_firstCallDone)
            {
                // No QFU exists at startup, so the task panel is asked to start the selection flow
                // right away.
                BreezeTaskPanel1.AskUserToSelectQFU();
                _Main_Shown_firstCallDone = true;
            }
        }

        /// <summary>
        /// Shows the splash screen, hides every workspace control and blanks both title texts.
        /// Because no QFU is selected yet, UpdateTitles then sets the window caption to the bare
        /// "breez75" text.
        /// </summary>
        private void Main_Load(object sender, EventArgs e)
        {
            ShowSplashScreen();

            MakeAllWorkspaceControlsNotVisible();

            TitlePanel1.Text = null;
            TitlePanel1.Text2 = null;
            UpdateTitles();
        }

        /// <summary>
        /// The splash screen is skipped when the command line denies it. Main_VisibleChanged hides
        /// it again once the form becomes visible.
        /// </summary>
        private void ShowSplashScreen()
        {
            bool bDisplay = true;

            if (Constants.IsSplashScreenDeniedOnCmdLine())
                bDisplay = false;

            if (bDisplay)
            {
                SplashScreenFunctions.ShowSplashScreen(5000);
            }
        }

        /// <summary>
        /// Dispatches task-panel actions. Almost every case hides all workspace controls, copies
        /// e.Text into the title only when it is non-empty (otherwise the previous title stays),
        /// and shows one control.
        /// </summary>
        private void BreezeTaskPanel1_ItemClick(object sender, BreezeTaskPanelActionEventArgs e)
        {
            bool jDoNotClose;

            // Switching away from the hourly editor first saves its edits. The callee can set
            // jDoNotClose to veto the switch, and then the current view stays as it is.
            if (ConflictEditor1.Visible)
            {
                jDoNotClose = false;
                ConflictEditor1.SaveAllEdits(true, ref jDoNotClose);
                if (jDoNotClose)
                    return;
            }

            switch (e.Action)
            {
                case BreezeTaskPanelAction.OrisQuarterUnitButton:
                    {
                        // The out argument writes straight into the field, and the && means the
                        // QFU dialog opens only when a DAHS id was obtained. Cancelling either
                        // dialog leaves the workspace untouched.
                        if (GetCedarDahsId(mSelectedCedarDahsId, out mSelectedCedarDahsId) && GetQFUFromUser(mSelectedCedarDahsId))
                        {
                            // This runs only after a confirmed selection, so the old workspace is
                            // cleared before the per-QFU rebuild.
                            MakeAllWorkspaceControlsNotVisible();

                            TitlePanel1.Text = null;

                            UpdateQFURelatedStuff();
                        }
                        break;
                    }
                case BreezeTaskPanelAction.UnitSettingsButton:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        UnitSettingsEditor1.Dock = DockStyle.Fill;
                        UnitSettingsEditor1.Visible = true;
                        
                        // DbilMain creates the database layer on first use for this QFU, using
                        // that QFU's connection strings.
                        UnitSettingsEditor1.Setup(DbilMain(), mSelectedQFU.SQLSiteID, mSelectedQFU.ORIS, mSelectedQFU.UnitID);

                        break;
                    }
                case BreezeTaskPanelAction.ManageEcmpsDocs:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        DocManager1.Dock = DockStyle.Fill;
                        DocManager1.Visible = true;

                        DocManager1.Setup(DbilMain(), mSelectedQFU.SQLSiteID, mSelectedQFU.ORIS, mSelectedQFU.UnitID);

                        break;
                    }
                case BreezeTaskPanelAction.ViewMonitorPlan:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        // A null plan id stops the action with a message, leaving the workspace
                        // empty because everything was hidden above.
                        Guid? lMonPlanRecordId = mSelectedQFU.MonPlanGuidToUse;

                        if ((lMonPlanRecordId == null))
                        {
                            Interaction.MsgBox("Cannot find monitor plan. [BUI-0075]", MsgBoxStyle.Exclamation, "breez75");
                            break;
                        }

                        TitlePanel1.Text = "Monitoring Plan";

                        // The plan is shown read-only, because the editing flag is false.
                        DisplayXMLInGrid(lMonPlanRecordId, false);

                        break;
                    }
                case BreezeTaskPanelAction.Appendix_D_Evaluator:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        // The range evaluator was already given the plan and options in
                        // UpdateQFURelatedStuff, so this case only reveals it.
                        mctrlRangeEvaluator.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.Load_Evaluator:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        mctrlLoadEvaluator.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.HourlyQualificationData:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        QualificationPercentUpdateUI1.Dock = DockStyle.Fill;
                        QualificationPercentUpdateUI1.Visible = true;

                        // Setup runs on every visit, so the qualification view always reflects the
                        // current QFU.
                        QualificationPercentUpdateUI1.Setup(mSelectedQFU);

                        break;
                    }
                case BreezeTaskPanelAction.GenerateRATAs:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        // qa certification test summaries
                        List<TestSummary> tests = new List<TestSummary>();
                        // Gathers the tests currently held by the six QA certification editors
                        // into one list. The generator therefore sees any edits made in those
                        // editors since the last QFU change.
                        tests.AddRange(mctrlLinearityEditor.QATests);
                        tests.AddRange(mctrlSFTLCheckEditor.QATests);
                        tests.AddRange(mctrlSFTLRefEditor.QATests);
                        tests.AddRange(mctrlFFTLTestEditor.QATests);
                        tests.AddRange(mctrlFFTLBaselineEditor.QATests);
                        tests.AddRange(mctrlRATAEditor.QATests);

                        QaGeneratorUI1.Dock = DockStyle.Fill;
                        QaGeneratorUI1.SetUp(mSelectedQFU, tests, null, null);
                        QaGeneratorUI1.Visible = true;

                        break;
                    }
                // The default label sits in the middle of the switch, but C# matches case labels
                // regardless of their order. These listed actions, and any action not handled
                // elsewhere, show the not-available label.
                case BreezeTaskPanelAction.Calibrations:
                case BreezeTaskPanelAction.LTFF:
                case BreezeTaskPanelAction.Evaluate_HG_Levels:
                case BreezeTaskPanelAction.EvaluateLoads:
                case BreezeTaskPanelAction.GenerateEmissionsRecords:
                case BreezeTaskPanelAction.RATA_Summary:
                default:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        lblNotImplemented.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_Linearities:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        // Options are rebuilt each time the editor is shown, so
                        // FindMonPlanGuidToUse runs again and DbilMain may be called.
                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        mctrlLinearityEditor.ChangeEmissionInputs(lOptions);

                        mctrlLinearityEditor.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_Relative_Accuracies:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        mctrlRATAEditor.ChangeEmissionInputs(lOptions);

                        mctrlRATAEditor.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_SFTL_Check:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        // The SFTL check editor is given the tests currently held by the SFTL
                        // reference editor, so it sees reference edits made earlier in this
                        // session.
                        mctrlSFTLCheckEditor.ChangeEmissionInputs(lOptions, mctrlSFTLRefEditor.QATests);

                        mctrlSFTLCheckEditor.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_SFTL_Ref:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        // The SFTL reference editor in turn draws on the RATA editor's current
                        // tests.
                        mctrlSFTLRefEditor.ChangeEmissionInputs(lOptions, mctrlRATAEditor.QATests);

                        mctrlSFTLRefEditor.Visible = true;

                        break;
                    }
                // These FFTL variants have no editor here and show the not-available label.
                case BreezeTaskPanelAction.QA_FFTL_Fuels:
                case BreezeTaskPanelAction.QA_FFTL_Networks:
                case BreezeTaskPanelAction.QA_FFTL_Transport:
                case BreezeTaskPanelAction.QA_FFTL_TransportAnnual:
                case BreezeTaskPanelAction.QA_FFTL_Units:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        lblNotImplemented.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_FFTL_Test:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        // The FFTL test editor receives the baseline editor's current tests, as
                        // SFTL check does with the reference editor.
                        mctrlFFTLTestEditor.ChangeEmissionInputs(lOptions, mctrlFFTLBaselineEditor.QATests);

                        mctrlFFTLTestEditor.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.QA_FFTL_Baseline:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                        mctrlFFTLBaselineEditor.ChangeEmissionInputs(lOptions);

                        mctrlFFTLBaselineEditor.Visible = true;

                        break;
                    }
                case BreezeTaskPanelAction.HourlyData:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        ConflictEditor1.Dock = DockStyle.Fill;
                        ConflictEditor1.Visible = true;

                        // A null Tag means no data has been loaded for the current QFU.
                        // UpdateQFURelatedStuff clears it, so data loads on the first visit after
                        // each selection. A failed load hides the editor and leaves the Tag null,
                        // so the next click tries again.
                        if ((ConflictEditor1.Tag == null))
                        {
                            if (ConflictEditor1.LoadData(mDI, mSelectedQFU.FirstDateInQuarter, mMPWrapper.RawMP, mSelectedQFU.UnitID, mSelectedQFU.LKAnalyzerUsagePeriods, mSelectedQFU.DataImportOverridePeriods))
                            {
                                ConflictEditor1.Tag = "Loaded";
                            }
                            else
                            {
                                Interaction.MsgBox("An error occurred while loading data.", MsgBoxStyle.Critical, "breez75");
                                ConflictEditor1.Visible = false;
                            }
                        }

                        break;
                    }
                case BreezeTaskPanelAction.CalData:  // calibrations taken from unit config data
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        CalibrationDataEditor1.Dock = DockStyle.Fill;
                        CalibrationDataEditor1.Visible = true;

                        // This uses the same load-once rule as the hourly editor: the Tag is set
                        // only after LoadData succeeds.
                        if ((CalibrationDataEditor1.Tag == null))
                        {
                            if (CalibrationDataEditor1.LoadData(mDI, mSelectedQFU.FirstDateInQuarter, mMPWrapper.RawMP, mSelectedQFU.LKAnalyzerUsagePeriods, mSelectedQFU.DataImportOverridePeriods))
                            {
                                CalibrationDataEditor1.Tag = "Loaded";
                            }
                            else
                            {
                                Interaction.MsgBox("An error occurred while loading calibrations.", MsgBoxStyle.Critical, "breez75");
                                CalibrationDataEditor1.Visible = false;
                            }
                        }

                        break;
                    }
                case BreezeTaskPanelAction.LTFFData:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        LTFFEditor1.Dock = DockStyle.Fill;
                        LTFFEditor1.Visible = true;

                        // The LTFF editor follows the same load-once rule and is hidden again if
                        // loading fails.
                        if ((LTFFEditor1.Tag == null))
                        {
                            if (LTFFEditor1.LoadData(mDI, mSelectedQFU.FirstDateInQuarter, mMPWrapper.RawMP, mSelectedQFU.UnitID, mSelectedQFU.DataImportOverridePeriods))
                            {
                                LTFFEditor1.Tag = "Loaded";
                            }
                            else
                            {
                                Interaction.MsgBox("An error occurred while loading LTFF data.", MsgBoxStyle.Critical, "breez75");
                                LTFFEditor1.Visible = false;
                            }
                        }

                        break;
                    }
                case BreezeTaskPanelAction.SimpleXMLEditor:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        // This action opens EmissionsGeneratorUI, which is set up with the current
                        // QFU each time it is shown.
                        EmissionsGeneratorUI1.Dock = DockStyle.Fill;
                        EmissionsGeneratorUI1.Visible = true;

                        EmissionsGeneratorUI1.Setup(mSelectedQFU);

                        break;
                    }
                case BreezeTaskPanelAction.MATS_Data_Validation:
                    {
                        // No workspace control is shown for this action. The fixed title replaces
                        // the old one only when the clicked item carried text.
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = "MATS not supported";
                        }

                        break;
                    }
                case BreezeTaskPanelAction.SubpartTTTTUnits:
                    {
                        MakeAllWorkspaceControlsNotVisible();

                        if (!string.IsNullOrEmpty(e.Text))
                        {
                            TitlePanel1.Text = e.Text;
                        }

                        SubpartTTTTUnitsEditor.Dock = DockStyle.Fill;
                        SubpartTTTTUnitsEditor.Visible = true;

                        // The TTTT editor loads lazily through its Tag, the same way the other
                        // data editors do.
                        UpdateSubpartTTTTUnitsEditor();

                        break;
                    }
            }
        }

        /// <summary>
        /// Hides every child of WorkspacePanel, both the designer controls and the editors added in
        /// the constructor. The handler calls this before showing any single control.
        /// </summary>
        private void MakeAllWorkspaceControlsNotVisible()
        {
            foreach (Control c in WorkspacePanel.Controls)
            {
                c.Visible = false;
            }
        }

        // returns whether or not to performed an operation - if this returns FALSE, the calling method should just exit, do nothing
        private bool GetCedarDahsId(int currentSelectedCedarDahsId, out int newCedarDahsId)
        {
            int lCedarDahsId;
            // The command line is consulted only when no id is held, that is, on the first
            // selection or after a cancel reset the id to zero. For example, if the command line
            // yields 12, the method returns true with 12 and no picker appears.
            if (currentSelectedCedarDahsId == 0)
            {
                // first try to get DAHS ID from command line
                lCedarDahsId = CommandLineFunctions.GetDAHSIDFromCommandLine2(Environment.CommandLine);
                if ((lCedarDahsId != 0))
                {
                    newCedarDahsId = lCedarDahsId;
                    return true;
                }
            }

            // Otherwise the DAHS picker opens with the current id passed in, and its out value is
            // adopted only on success.
            if (DasSelector.GetDahsIDFromUser(this, currentSelectedCedarDahsId, out lCedarDahsId))
            {
                newCedarDahsId = lCedarDahsId;
                return true;
            }
            else
            {
                // On cancel the caller's field becomes zero and false tells it to stop.
                newCedarDahsId = 0;
                return false;
            }
        }

        /// <summary>
        /// Presets the QFU dialog from the remembered settings when nothing is selected yet, or
        /// from the current QFU otherwise. The wait cursor covers the dialog's construction.
        /// </summary>
        private bool GetQFUFromUser(int cedarDahsID)
        {
            this.Cursor = Cursors.WaitCursor;

            SelectQFUDialog lDialog = new SelectQFUDialog(cedarDahsID);

            if (mSelectedQFU == null)
            {
                lDialog.SetQFU(Settings1.Default.SelectedQuarter, Settings1.Default.SelectedORIS, Settings1.Default.SelectedUnit, true);
            }
            else
            {
                lDialog.SetQFU(mSelectedQFU.FirstDateInQuarter, mSelectedQFU.ORIS, mSelectedQFU.UnitID, true);
            }

            this.Cursor = Cursors.Default;

            // A cancel returns false and keeps the previous mSelectedQFU.
            if (lDialog.ShowDialog(this) == DialogResult.Cancel)
                return false;

            // The dialog may yield null here. The method still returns true, and
            // UpdateQFURelatedStuff then enables only the QFU group with false.
            mSelectedQFU = lDialog.SelectedQFU;

            if (mSelectedQFU != null)
            {
                // Records the choice in the settings values that preset the dialog whenever no QFU
                // is selected.
                Settings1.Default.SelectedQuarter = mSelectedQFU.FirstDateInQuarter;
                Settings1.Default.SelectedORIS = mSelectedQFU.ORIS;
                Settings1.Default.SelectedUnit = mSelectedQFU.UnitID;
            }

            return true;
        }

        /// <summary>
        /// Creates the database layer once for each QFU and caches it until UpdateQFURelatedStuff
        /// disposes it. It reads mSelectedQFU, so a QFU must be selected first. A failed setup
        /// shows a message, but the created instance is still cached and returned.
        /// </summary>
        internal C7mDBIL.Main DbilMain()
        {
            if (mDBILMain == null)
            {
                mDBILMain = new C7mDBIL.Main();
                // The handler is attached before Setup, so messages raised during setup are
                // forwarded too.
                mDBILMain.Message += Dbil_Message;

                bool ok;

                if (mDBILMain.Setup())
                {
                    // SetupSiteID4 runs only when the general Setup succeeded, and its result
                    // decides whether the error message appears.
                    ok = mDBILMain.SetupSiteID4(mSelectedQFU.SQLSiteID,
                        mSelectedQFU.SQLConfigConnection_DotNet,
                        mSelectedQFU.SQLDataConnection_DotNet,
                        mSelectedQFU.SQLShortTermDataConnection_DotNet,
                        mSelectedQFU.SQLRealtimeConnection_DotNet,
                        mSelectedQFU.SQLBreezeConnection_DotNet);
                }
                else
                {
                    ok = false;
                }

                if (!ok)
                {
                    Interaction.MsgBox("Cannot initialize database connections. [BUI-0103]", MsgBoxStyle.Critical, "breez75");
                }
            }
            return mDBILMain;
        }

        /// <summary>
        /// Forwards database-layer messages to the static raiser under code BUI-0106. The
        /// subscribed C7MessageHandler then sends them to the message window.
        /// </summary>
        void Dbil_Message(MsgTypeEnum lngMsgType, string strDescription)
        {
            MsgRaising.RaiseMessage(lngMsgType, "BUI-0106", strDescription);
        }

        /// <summary>
        /// Returns the Breeze database object from the current database layer. Callers use ?. on
        /// the result, so a null record lookup and a missing database both lead to their not-found
        /// branch.
        /// </summary>
        internal CedarDBBreeze BreezeDB()
        {
            Main lDbilMain = DbilMain();

            if (lDbilMain == null)
            {
                return null;
            }

            return lDbilMain.CedarDBBreeze;
        }

        /// <summary>
        /// Rebuilds all per-QFU state in stages: teardown, monitoring plan, DI1Main, QA editor
        /// setup, and task-panel flags. The ok flag chains the stages, so any failure skips the
        /// later ones and leaves only the QFU group enabled. The titles are refreshed first, so
        /// they follow the selection even when loading fails.
        /// </summary>
        public void UpdateQFURelatedStuff()
        {
            bool ok = false;

            try
            {
                this.Cursor = Cursors.WaitCursor;

                ok = mSelectedQFU != null;

                UpdateTitles();

                // clean up
                if (mDBILMain != null)
                {
                    mDBILMain.Dispose();
                    mDBILMain = null;
                }

                if (mDI != null)
                {
                    mDI.Dispose();
                    mDI = null;
                }

                mMPWrapper = null;
                // Clearing these Tags makes each data editor reload on its next visit instead of
                // showing the previous QFU's data.
                ConflictEditor1.Tag = null;
                CalibrationDataEditor1.Tag = null;
                LTFFEditor1.Tag = null;

                // gather required info

                // monitoring plan
                if (ok)
                {
                    mMPWrapper = new MonitoringPlanWrapper();

                    // The plan id is resolved again for the new QFU before it is read.
                    mSelectedQFU.FindMonPlanGuidToUse();

                    Guid? lMpOfficialRecordId = mSelectedQFU.MonPlanGuidToUse;

                    // A null Guid? gives an empty string from ToString, so this test catches a
                    // missing plan id.
                    if (string.IsNullOrEmpty(lMpOfficialRecordId.ToString()))
                    {
                        string msg = String.Format("Can't load monitor plan. Monitor plan not found in ECMPS documents in database.{0}{0}Please upload the monitor plan using '{1}'. [BUI-0018]",
                            Environment.NewLine, BreezeTaskPanel1.Cmd_ManageEcmpsDocs);

                        System.Windows.Forms.MessageBox.Show(this, msg, "breez75", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        ok = false;
                    }
                    else
                    {
                        // The ?. makes an unavailable database fall into the same not-found branch
                        // as a missing record.
                        BreezeEcmpsDoc lEcmpsRecord = this.BreezeDB()?.GetECMPSOfficialDocumentRecord(mSelectedQFU.SQLSiteID, mSelectedQFU.MonPlanGuidToUse);

                        if (lEcmpsRecord == null)
                        {
                            string msg = String.Format("Can't load monitor plan '{0}'. Monitor plan not found in ECMPS documents in database. [BUI-0085]", mSelectedQFU.MonPlanGuidToUse.ToString());

                            System.Windows.Forms.MessageBox.Show(this, msg, "breez75", MessageBoxButtons.OK, MessageBoxIcon.Error);

                            ok = false;
                        }
                        else
                        {
                            string lMonPlanText = lEcmpsRecord.DocContent;

                            // The record's Comment is used as the identifier given to the
                            // deserializer. When it is blank, RecordID's text is used, or "" if
                            // that is null too.
                            string lRecIdStr = lEcmpsRecord.Comment;
                            if (string.IsNullOrWhiteSpace(lRecIdStr))
                                lRecIdStr = (lEcmpsRecord.RecordID?.ToString()) ?? "";

                            // ok is true at this point, so this line simply takes the
                            // deserializer's result.
                            ok = ok && mMPWrapper.DeserializeFromString(lRecIdStr, lMonPlanText, false);

                            if (!ok)
                            {
                                string msg = String.Format("Can't deserialize monitor plan '{0}'. [BUI-0086]", mSelectedQFU.MonPlanGuidToUse.ToString());

                                System.Windows.Forms.MessageBox.Show(this, msg, "breez75", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                }

                // DI
                if (ok)
                {
                    bool lDiOK;
                    // The DI1Main is built from the same site id and connection strings as the
                    // database layer, and its success comes back through lDiOK.
                    mDI = new DI1Main(mSelectedQFU.SQLSiteID,
                    "",
                    mSelectedQFU.SQLConfigConnection_DotNet,
                    mSelectedQFU.SQLDataConnection_DotNet,
                    mSelectedQFU.SQLShortTermDataConnection_DotNet,
                    mSelectedQFU.SQLRealtimeConnection_DotNet,
                    mSelectedQFU.SQLBreezeConnection_DotNet,
                    false,
                    out lDiOK);

                    ok = ok && lDiOK;

                    if (!ok)
                    {
                        System.Windows.Forms.MessageBox.Show(this, "Can't load CeDAR. [BUI-0019]", "breez75", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }

                // update qa certification panels
                if (ok)
                {
                    // feed the calculator input processors
                    InputOptionsPlusDI lOptions = GetQACertEmissionOptions();
                    mctrlLinearityEditor.Setup(mMPWrapper.RawMP, lOptions);
                    mctrlSFTLCheckEditor.Setup(mMPWrapper.RawMP, lOptions, null);
                    mctrlSFTLRefEditor.Setup(mMPWrapper.RawMP, lOptions, null);
                    mctrlFFTLTestEditor.Setup(mMPWrapper.RawMP, lOptions, null);
                    mctrlFFTLBaselineEditor.Setup(mMPWrapper.RawMP, lOptions);
                    mctrlRATAEditor.Setup(mMPWrapper.RawMP, lOptions);
                    mctrlLoadEvaluator.Setup(mMPWrapper.RawMP, lOptions);
                    mctrlRangeEvaluator.Setup(mMPWrapper.RawMP, lOptions);
                }

                // update buttons
                if (ok)
                {
                    bool lIsLme = false;
                    bool lNeedsLTFF = false;
                    bool lIsAppendixE = false;
                    bool lIsAppendixD = false;
                    bool lIsEvalLoads = false;
                    bool lIsFlowMonitor = false;
                    bool lCanUpdateQualifications = false;
                    bool lReportsMATS = false;
                    bool lReportsTTTT = false;

                    // Scans every unit, stack or pipe in the plan. Each flag is sticky: once one
                    // unit sets it, later units are not checked for that flag. For example, if the
                    // first unit defines AD and the second does not, UsesAppendixD stays true.
                    foreach (var unit in this.mMPWrapper.RawMP.UnitsStacksPipes_())
                    {
                        // the last date in the quarter
                        var lLastDate = CalendarRoutines.GetLastDateTimeInQuarter(mSelectedQFU.FirstDateInQuarter);

                        // see if we need to do the range evaluator
                        if (lIsAppendixD == false)
                        {
                            lIsAppendixD = unit.IsMonMethodDefined_(MonMethodCategory.AD, mSelectedQFU.FirstDateInQuarter, lLastDate);
                        }

                        // see if unit uses a flow monitor
                        if (lIsFlowMonitor == false)
                        {
                            lIsFlowMonitor = unit.DoesMonSystemTypeUseComponentType_(mSelectedQFU.FirstDateInQuarter, SystemTypeCodeType.FLOW, MonSysFilter.Active, ComponentTypeCodeType.FD);
                        }

                        // if it is not already determined to have one, check if it has an HG-level flow monitor
                        if (lIsAppendixE == false)
                        {
                            lIsAppendixE = unit.IsMonMethodDefined_(MonMethodCategory.HGFF, mSelectedQFU.FirstDateInQuarter, lLastDate);
                        }

                        // check if the unit is low mass emissions
                        if (lIsLme == false)
                        {
                            lIsLme = unit.IsMonMethodDefined_(MonMethodCategory.LME, mSelectedQFU.FirstDateInQuarter, lLastDate);
                        }

                        // determine if it belongs on here, LTFF
                        if (lNeedsLTFF == false)
                        {
                            // LME may have been set by this unit or an earlier one. So if unit A
                            // defines LME and unit B defines only F2LC, the flag becomes true
                            // while B is checked.
                            lNeedsLTFF = lIsLme && unit.IsMonMethodDefined_(MonMethodCategory.F2LC, mSelectedQFU.FirstDateInQuarter, lLastDate);
                        }

                        // check if the unit report MATS
                        if (lReportsMATS == false)
                        {
                            lReportsMATS = unit.IsMonMethodDefined_(MonMethodCategory.HCL, mSelectedQFU.FirstDateInQuarter, lLastDate);
                        }

                        // determine if we need to set by-hours db qualification to true or false
                        foreach (var qualification in unit.MonitoringQualificationData)
                        {
                            if (lCanUpdateQualifications == false && 
                                (qualification.QualificationTypeCode == QualTypeCodeType.LMER 
                                || qualification.QualificationTypeCode == QualTypeCodeType.FUELFYC 
                                || qualification.QualificationTypeCode == QualTypeCodeType.BEST)
                               )
                            {
                                lCanUpdateQualifications = true;
                            }
                        }

                        // determine if it uses load
                        if (lIsEvalLoads == false)
                        {
                            // Load counts as used when a monitor load exists at the quarter's last
                            // date.
                            lIsEvalLoads = unit.FindMonitorLoad_(CalendarRoutines.GetLastDateTimeInQuarter(mSelectedQFU.FirstDateInQuarter)) != null;
                        }
                    }

                    // The TTTT flag comes from the QFU itself rather than from the plan scan.
                    lReportsTTTT = mSelectedQFU.SubpartTTTTVisible;

                    // Clearing the Tag and the displayed data makes the TTTT editor reload for the
                    // new QFU.
                    SubpartTTTTUnitsEditor.Tag = null;
                    SubpartTTTTUnitsEditor.ResetDisplayedData();

                    BreezeTaskPanel1.IsLME = lIsLme;
                    BreezeTaskPanel1.UsesLTFF = lNeedsLTFF;
                    BreezeTaskPanel1.IsAppendixE = lIsAppendixE; // EvaluateHG
                    BreezeTaskPanel1.UsesAppendixD = lIsAppendixD;  // Range
                    BreezeTaskPanel1.UsesFlowMonitor = lIsFlowMonitor;
                    BreezeTaskPanel1.CanUpdateQualifications = lCanUpdateQualifications;
                    BreezeTaskPanel1.UsesLoad = lIsEvalLoads;
                    BreezeTaskPanel1.ReportsMATS = lReportsMATS;
                    BreezeTaskPanel1.ReportsTTTT = lReportsTTTT;

                    // enable buttons
                    BreezeTaskPanel1.EnableAllGroups();
                }
                else
                {
                    // After any failure, only QFU selection is offered. The argument tells the
                    // panel whether a QFU exists at all.
                    BreezeTaskPanel1.EnableOnlyQFUGroup(mSelectedQFU != null ? true : false);
                }
            }
            catch (Exception ex)
            {
                // An exception leaves only QFU selection available, as on any other failure.
                ok = false;
                // The exception text is appended to the fixed message.
                Interaction.MsgBox("Can't load required data. [BUI-0020] " + ex.Message, MsgBoxStyle.Critical, "breez75");
                BreezeTaskPanel1.EnableOnlyQFUGroup(mSelectedQFU != null ? true : false);
            }
            finally
            {
                // The finally block restores the cursor whatever the outcome.
                this.Cursor = Cursors.Default;
            }

            if (ok)
            {
                try
                {
                    this.Cursor = Cursors.WaitCursor;
                }
                finally
                {
                    this.Cursor = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Loads TTTT data only when the Tag is null. A failed load hides the editor and leaves the
        /// Tag null, so the next visit tries again.
        /// </summary>
        private void UpdateSubpartTTTTUnitsEditor()
        {
            if (SubpartTTTTUnitsEditor.Tag == null)
            {
                if (SubpartTTTTUnitsEditor.LoadData(mSelectedQFU, mMPWrapper.RawMP))
                {
                    SubpartTTTTUnitsEditor.Tag = "Loaded";
                }
                else
                {
                    Interaction.MsgBox("An error occurred while loading Subpart TTTT data.", MsgBoxStyle.Critical, "breez75");
                    SubpartTTTTUnitsEditor.Visible = false;
                }
            }
        }

        /// <summary>
        /// Builds a fresh options object from the current QFU for the QA editors and evaluators. It
        /// calls DbilMain, which may create the database layer, and FindMonPlanGuidToUse. The
        /// MonPlan and QAData fields are left null, and both document names and the submission
        /// comment are empty.
        /// </summary>
        private InputOptionsPlusDI GetQACertEmissionOptions()
        {
            InputOptionsPlusDI lOptions = new InputOptionsPlusDI(mDI, DbilMain());

            lOptions.ORIS = mSelectedQFU.ORIS;
            lOptions.FirstDateInQuarter = mSelectedQFU.FirstDateInQuarter;
            lOptions.UnitID = mSelectedQFU.UnitID;

            mSelectedQFU.FindMonPlanGuidToUse();
            lOptions.MonPlanGuidToLoad = mSelectedQFU.MonPlanGuidToUse;

            lOptions.SQLSiteID = mSelectedQFU.SQLSiteID;
            lOptions.SQLConfigConnection = mSelectedQFU.SQLConfigConnection_DotNet;
            lOptions.SQLDataConnection = mSelectedQFU.SQLDataConnection_DotNet;
            lOptions.SQLShortTermDataConnection = mSelectedQFU.SQLShortTermDataConnection_DotNet;
            lOptions.SQLBreezeConnection = mSelectedQFU.SQLBreezeConnection_DotNet;
            // An as cast gives null when the QFU's period collections are not List instances of
            // these interfaces. The options then carry null for that field.
            lOptions.LKAnalyzerUsagePeriods = mSelectedQFU.LKAnalyzerUsagePeriods as List<ILKAnalyzerUsagePeriod>;
            lOptions.DataImportOverridePeriods = mSelectedQFU.DataImportOverridePeriods as List<IDataImportOverridePeriod>;

            lOptions.OutputDocName = "";
            lOptions.LogDocName = "";
            lOptions.MonPlan = null;
            lOptions.QAData = null;

            lOptions.RoundOpTimesToQuarterHour = false;

            lOptions.StopForErrors = false;
            lOptions.SubmissionComment = "";

            return lOptions;
        }

        /// <summary>
        /// Builds the caption from the QFU. For example, ORIS 1234, unit 1 and a first quarter date
        /// in 2020 give "ORIS 1234 - Unit 1 - 2020 qtr N". The facility name and then the site id
        /// are prefixed when they do not already appear, and "breez75 - " goes in front of the
        /// result.
        /// </summary>
        private void UpdateTitles()
        {
            if (mSelectedQFU == null)
            {
                this.Text = "breez75";
            }
            else
            {
                string strUnit = mSelectedQFU.UnitID;

                string firstPartOfTitle;

                // Stack and pipe ids are shown as they are, and other ids get the "Unit " prefix.
                if (!UnitStackPipeIDFunctions.IsStackOrPipeID(mSelectedQFU.UnitID))
                    strUnit = "Unit " + strUnit;

                firstPartOfTitle = String.Format("ORIS {0} - {1} - {2} qtr {3}", mSelectedQFU.ORIS, strUnit, mSelectedQFU.FirstDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(mSelectedQFU.FirstDateInQuarter));

                // Contains prevents the facility name from being doubled if it already appears. An
                // empty name counts as contained, so nothing is prepended.
                if (!firstPartOfTitle.Contains(mSelectedQFU.FacilityName))
                    firstPartOfTitle = mSelectedQFU.FacilityName + " - " + firstPartOfTitle;

                if (!firstPartOfTitle.Contains(mSelectedQFU.SQLSiteID))
                    firstPartOfTitle = mSelectedQFU.SQLSiteID + " - " + firstPartOfTitle;

                this.Text = string.Format("{0} - {1}", "breez75", firstPartOfTitle);
            }
        }

        /// <summary>
        /// Clears the grid and applies the editing flag to add, edit and remove. It then loads the
        /// record's XML through a StringReader, inferring the schema. A null id or a missing record
        /// still shows an empty grid. On an exception the grid is not made visible and a message is
        /// shown.
        /// </summary>
        private void DisplayXMLInGrid(Guid? recordId, bool allowEditing = false)
        {
            XmlGridEditor1.Clear();
            XmlGridEditor1.AllowAdd = allowEditing;
            XmlGridEditor1.AllowEdit = allowEditing;
            XmlGridEditor1.AllowRemove = allowEditing;

            try
            {
                if (recordId != null)
                {
                    BreezeEcmpsDoc lEcmpsRecord = this.BreezeDB()?.GetECMPSOfficialDocumentRecord(mSelectedQFU.SQLSiteID, recordId);

                    if (lEcmpsRecord != null)
                    {
                        using (TextReader lFile = new StringReader(lEcmpsRecord.DocContent))
                        {
                            XmlGridEditor1.ReadXml(lFile, XmlReadMode.InferSchema);
                            XmlGridEditor1.Expand();
                        }
                    }
                }

                XmlGridEditor1.Dock = DockStyle.Fill;
                XmlGridEditor1.Visible = true;
            }
            catch (Exception ex)
            {
                Interaction.MsgBox("Can't load XML. [BUI-0077] " + ex.Message, MsgBoxStyle.Exclamation, "breez75");
            }
        }

        /// <summary>
        /// Loads from a file path under the same rules. A missing file shows an empty grid and
        /// gives no message.
        /// </summary>
        private void DisplayXMLInGrid(string filename, bool allowEditing = false)
        {
            XmlGridEditor1.Clear();
            XmlGridEditor1.AllowAdd = allowEditing;
            XmlGridEditor1.AllowEdit = allowEditing;
            XmlGridEditor1.AllowRemove = allowEditing;

            try
            {
                if (File.Exists(filename))
                {
                    XmlGridEditor1.ReadXml(filename, XmlReadMode.InferSchema);
                    XmlGridEditor1.Expand();
                }

                XmlGridEditor1.Dock = DockStyle.Fill;
                XmlGridEditor1.Visible = true;
            }
            catch (Exception ex)
            {
                Interaction.MsgBox("Can't load XML. " + ex.Message, MsgBoxStyle.Exclamation, "breez75");
            }
        }

        #region "IRaiseMsg Support"

        /// <summary>
        /// Invoke is synchronous, so a worker thread waits until the entry has been added. The
        /// re-entrant call then runs on the UI thread and takes the else branch.
        /// </summary>
        public void RaiseMsg(string msg)
        {
            if (this.InvokeRequired)
            {
                // Windows Forms are not thread safe, and if we attempt 
                // to invoke a control's method from the wrong thread, we get 
                // an exception. We can avoid this by checking the control's
                // InvokeRequired property and passing the desired operation
                // to the UI thread if necessary.
                // See http://msdn.microsoft.com/en-us/library/327ezyka(v=VS.90).aspx
                RaiseMsgCallback1 d = new RaiseMsgCallback1(RaiseMsg);
                this.Invoke(d, new object[] { msg });
            }
            else
            {
                // add message to message window
                if ((mMsgWindow != null))
                {
                    mMsgWindow.AddEntry(msg);
                }
            }
        }

        /// <summary>
        /// Same marshalling as the plain overload, with the colour passed through to the window
        /// entry.
        /// </summary>
        public void RaiseMsg(string msg, Color textColor)
        {
            if (this.InvokeRequired)
            {
                // Windows Forms are not thread safe, and if we attempt 
                // to invoke a control's method from the wrong thread, we get 
                // an exception. We can avoid this by checking the control's
                // InvokeRequired property and passing the desired operation
                // to the UI thread if necessary.
                // See http://msdn.microsoft.com/en-us/library/327ezyka(v=VS.90).aspx
                RaiseMsgCallback2 d = new RaiseMsgCallback2(RaiseMsg);
                this.Invoke(d, new object[] { msg, textColor });
            }
            else
            {
                // add message to message window
                if ((mMsgWindow != null))
                {
                    mMsgWindow.AddEntry(msg, textColor);
                }
            }
        }

        /// <summary>
        /// Clears the window's entries, and does nothing once Dispose has removed the window.
        /// </summary>
        public void ClearMsgWindow()
        {
            if ((mMsgWindow != null))
            {
                mMsgWindow.ClearEntries();
            }
        }

        /// <summary>
        /// Restores a minimized window before bringing it to the front. It can be reached from
        /// Ctrl+M or from the Messages menu item.
        /// </summary>
        public void ShowMsgWindow()
        {
            if ((mMsgWindow != null))
            {
                mMsgWindow.Show();
                if (mMsgWindow.WindowState == FormWindowState.Minimized)
                {
                    mMsgWindow.WindowState = FormWindowState.Normal;
                }
                mMsgWindow.BringToFront();
            }
        }

        /// <summary>
        /// Severities at or below Error in MsgTypeEnum order appear in red, and all others in the
        /// default colour.
        /// </summary>
        private void LantarelMessageEventHandler(object sender, Common.General.MessageEventArgs e)
        {
            string tempStr = FixDoubleNewlines(e.TextAndSeverity);
            if (e.Severity <= MsgTypeEnum.Error)
            {
                RaiseMsg(tempStr, Color.Red);
            }
            else
            {
                RaiseMsg(tempStr);
            }
        }

        /// <summary>
        /// The explicit IRaiseMsg member sends calls through C7MessageHandler under code BUI-0109
        /// with a null sender, so they get the same colouring as the static event.
        /// </summary>
        void IRaiseMsg.RaiseMsg(MsgTypeEnum lngMsgType, string strDescription)
        {
            C7MessageHandler(null, new MsgEventArgs(lngMsgType, "BUI-0109", strDescription));
        }

        /// <summary>
        /// An entry appears in red when either error flag is set.
        /// </summary>
        private void C7MessageHandler(object sender, MsgEventArgs e)
        {
            string tempStr = FixDoubleNewlines(e.TextAndSeverity);
            if (e.IsError || e.IsSeriousError)
            {
                RaiseMsg(tempStr, Color.Red);
            }
            else
            {
                RaiseMsg(tempStr);
            }
        }

        /// <summary>
        /// Null becomes "". Replace makes one left-to-right pass over non-overlapping pairs, so
        /// three newlines in a row become two, not one.
        /// </summary>
        private string FixDoubleNewlines(string s)
        {
            string temp = s ?? "";
            return temp.Replace(Environment.NewLine + Environment.NewLine, Environment.NewLine);
        }

        // Add delegate class - so we can call this from a thread other than the main thread, if necessary
        private delegate void RaiseMsgCallback1(string msg);

        /// <summary>
        /// These signatures match the two RaiseMsg overloads, which lets each one pass itself to
        /// Invoke.
        /// </summary>
        private delegate void RaiseMsgCallback2(string msg, Color textColor);
        #endregion

        /// <summary>
        /// Only Ctrl+M with no Alt or Shift opens the messages window. KeyPreview, set in
        /// InitializeComponent, lets the form see the key before the focused child control does.
        /// </summary>
        private void Main_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.M && e.Control && !e.Alt && !e.Shift)
            {
                e.Handled = true;
                ShowMsgWindow();
            }
        }

        /// <summary>
        /// Close starts the normal form shutdown, which ends in Dispose.
        /// </summary>
        private void ExitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Shows the installed product name, a blank line and then the icon attribution. The "\r\n"
        /// argument fills both {1} slots.
        /// </summary>
        private void AboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            WindowsInstallerInfo winstall = new WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.Breeze75);

            Interaction.MsgBox(string.Format("{0}{1}{1}{2}", winstall.InstalledProductName, "\r\n", cIconAttribution), MsgBoxStyle.Information, "breez75");
        }

        /// <summary>
        /// Starts the loader executable from the folder holding this assembly, and shows a message
        /// if launching fails.
        /// </summary>
        private void LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Lantarel.Breeze.UI.Tools.XMLToCedarLoader.exe"));
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(string.Format("Can't launch application. {0}", ex.Message), MsgBoxStyle.Exclamation, "breez75");
            }
        }

        /// <summary>
        /// Opens a new process of this same executable and passes the chosen file as its argument.
        /// The quotes keep a path with spaces as one argument.
        /// </summary>
        private void ViewXMLFileInTreeGridToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (OpenXMLFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                string file = OpenXMLFileDialog.FileName;

                try
                {
                    System.Diagnostics.Process.Start(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), Assembly.GetExecutingAssembly().GetName().Name + ".exe"), "\"" + file + "\"");
                }
                catch (Exception ex)
                {
                    Interaction.MsgBox(string.Format("Can't launch application. {0}", ex.Message), MsgBoxStyle.Exclamation, "breez75");
                }
            }
        }

        /// <summary>
        /// Any change in visibility hides the splash screen, so it goes away once the form first
        /// appears.
        /// </summary>
        private void Main_VisibleChanged(object sender, EventArgs e)
        {
            SplashScreenFunctions.HideSplashScreen();
        }

        /// <summary>
        /// Raised by the TTTT editor. It saves the current QFU's configuration with the
        /// SubpartTTTTUnits save option.
        /// </summary>
        private void TTTTAnnualOutputEditor_SaveConfigChanges(object sender, EventArgs e)
        {
            ConfigUpdateMethods.SaveConfigChanges(mSelectedQFU, ConfigUpdateMethods.ConfigSaveOptions.SubpartTTTTUnits);
        }

        private void MessagesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ShowMsgWindow();
        }

        /// <summary>
        /// Disposes the designer components, then closes the message window. AppIsClosing is set
        /// before Close so the window can see it while closing. base.Dispose runs in finally, so it
        /// happens even if closing throws.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }

                if (mMsgWindow != null)
                {
                    // Once the field is set to null, later RaiseMsg, ClearMsgWindow and
                    // ShowMsgWindow calls do nothing.
                    mMsgWindow.AppIsClosing = true;
                    mMsgWindow.Close();
                    mMsgWindow = null;
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Designer layout. The task panel fills the fixed left pane, and the title panel and
        /// WorkspacePanel share the right pane. The designer-built editors are placed at
        /// design-time sizes but get DockStyle.Fill when a task shows them. The ItemClick, menu,
        /// Shown, Load, KeyDown and VisibleChanged handlers are wired here. The "Breeze75" caption
        /// set here is replaced by UpdateTitles during Load.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.MainSplitContainer = new System.Windows.Forms.SplitContainer();
            this.BreezeTaskPanel1 = new BreezeTaskPanel();
            this.BreezeTaskPanel1.ItemClick += BreezeTaskPanel1_ItemClick;
            this.TitlePanel1 = new TitlePanel();
            this.WorkspacePanel = new System.Windows.Forms.Panel();
            this.SubpartTTTTUnitsEditor = new SubpartTTTTEditor();
            this.SubpartTTTTUnitsEditor.SaveConfigChanges += TTTTAnnualOutputEditor_SaveConfigChanges;
            this.CalibrationDataEditor1 = new CalibrationDataEditor();
            this.LTFFEditor1 = new LTFFEditor();
            this.QaGeneratorUI1 = new QAGeneratorUI();
            this.XmlGridEditor1 = new XMLGridEditor();
            this.EmissionsGeneratorUI1 = new EmissionsGeneratorUI();
            this.ConflictEditor1 = new HourlyDataEditor();
            this.UnitSettingsEditor1 = new UnitSettingsEditor();
            this.DocManager1 = new DocManager();
            this.lblNotImplemented = new System.Windows.Forms.Label();
            this.QualificationPercentUpdateUI1 = new QualificationPercentUpdateUI();
            this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
            this.FileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExitToolStripMenuItem.Click += ExitToolStripMenuItem_Click;
            this.ToolsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Click += LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem_Click;
            this.ViewXMLFileInTreeGridToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ViewXMLFileInTreeGridToolStripMenuItem.Click += ViewXMLFileInTreeGridToolStripMenuItem_Click;
            this.HelpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AboutToolStripMenuItem.Click += AboutToolStripMenuItem_Click;
            this.OpenXMLFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.BackgroundWorkerQualifications = new System.ComponentModel.BackgroundWorker();
            this.MessagesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.MainSplitContainer.Panel1.SuspendLayout();
            this.MainSplitContainer.Panel2.SuspendLayout();
            this.MainSplitContainer.SuspendLayout();
            this.WorkspacePanel.SuspendLayout();
            this.MenuStrip1.SuspendLayout();
            this.SuspendLayout();
            //
            // MainSplitContainer
            //
            this.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.MainSplitContainer.Location = new System.Drawing.Point(0, 24);
            this.MainSplitContainer.Name = "MainSplitContainer";
            this.MainSplitContainer.Panel1.Controls.Add(this.BreezeTaskPanel1);
            this.MainSplitContainer.Panel2.Controls.Add(this.TitlePanel1);
            this.MainSplitContainer.Panel2.Controls.Add(this.WorkspacePanel);
            this.MainSplitContainer.Panel2.Padding = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.MainSplitContainer.Size = new System.Drawing.Size(754, 480);
            this.MainSplitContainer.SplitterDistance = 254;
            this.MainSplitContainer.TabIndex = 0;
            this.MainSplitContainer.TabStop = false;
            //
            // BreezeTaskPanel1
            //
            this.BreezeTaskPanel1.CanUpdateQualifications = false;
            this.BreezeTaskPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BreezeTaskPanel1.IsAppendixE = false;
            this.BreezeTaskPanel1.IsLME = false;
            this.BreezeTaskPanel1.IsNonOpQuarter = false;
            this.BreezeTaskPanel1.Location = new System.Drawing.Point(0, 0);
            this.BreezeTaskPanel1.Name = "BreezeTaskPanel1";
            this.BreezeTaskPanel1.ReportsMATS = false;
            this.BreezeTaskPanel1.ReportsTTTT = false;
            this.BreezeTaskPanel1.Size = new System.Drawing.Size(254, 480);
            this.BreezeTaskPanel1.TabIndex = 0;
            this.BreezeTaskPanel1.UsesAppendixD = false;
            this.BreezeTaskPanel1.UsesFlowMonitor = false;
            this.BreezeTaskPanel1.UsesLoad = false;
            this.BreezeTaskPanel1.UsesPMMonitor = false;
            //
            // TitlePanel1
            //
            this.TitlePanel1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.TitlePanel1.BackColor = System.Drawing.SystemColors.ButtonShadow;
            this.TitlePanel1.Location = new System.Drawing.Point(0, 3);
            this.TitlePanel1.Name = "TitlePanel1";
            this.TitlePanel1.Size = new System.Drawing.Size(493, 23);
            this.TitlePanel1.TabIndex = 1;
            this.TitlePanel1.Text1 = "(title)";
            this.TitlePanel1.Text2 = "2000 qtr 0";
            //
            // WorkspacePanel
            //
            this.WorkspacePanel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.WorkspacePanel.Controls.Add(this.SubpartTTTTUnitsEditor);
            this.WorkspacePanel.Controls.Add(this.CalibrationDataEditor1);
            this.WorkspacePanel.Controls.Add(this.LTFFEditor1);
            this.WorkspacePanel.Controls.Add(this.QaGeneratorUI1);
            this.WorkspacePanel.Controls.Add(this.XmlGridEditor1);
            this.WorkspacePanel.Controls.Add(this.EmissionsGeneratorUI1);
            this.WorkspacePanel.Controls.Add(this.ConflictEditor1);
            this.WorkspacePanel.Controls.Add(this.UnitSettingsEditor1);
            this.WorkspacePanel.Controls.Add(this.DocManager1);
            this.WorkspacePanel.Controls.Add(this.lblNotImplemented);
            this.WorkspacePanel.Controls.Add(this.QualificationPercentUpdateUI1);
            this.WorkspacePanel.Location = new System.Drawing.Point(0, 32);
            this.WorkspacePanel.Name = "WorkspacePanel";
            this.WorkspacePanel.Size = new System.Drawing.Size(493, 442);
            this.WorkspacePanel.TabIndex = 0;
            //
            // SubpartTTTTUnitsEditor
            //
            this.SubpartTTTTUnitsEditor.Location = new System.Drawing.Point(73, 72);
            this.SubpartTTTTUnitsEditor.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.SubpartTTTTUnitsEditor.Name = "SubpartTTTTUnitsEditor";
            this.SubpartTTTTUnitsEditor.Size = new System.Drawing.Size(648, 405);
            this.SubpartTTTTUnitsEditor.TabIndex = 9;
            //
            // CalibrationDataEditor1
            //
            this.CalibrationDataEditor1.Location = new System.Drawing.Point(114, 187);
            this.CalibrationDataEditor1.Name = "CalibrationDataEditor1";
            this.CalibrationDataEditor1.Size = new System.Drawing.Size(85, 51);
            this.CalibrationDataEditor1.TabIndex = 7;
            //
            // LTFFEditor1
            //
            this.LTFFEditor1.Location = new System.Drawing.Point(114, 187);
            this.LTFFEditor1.Name = "LTFFEditor1";
            this.LTFFEditor1.Size = new System.Drawing.Size(85, 51);
            this.LTFFEditor1.TabIndex = 10;
            //
            // QaGeneratorUI1
            //
            this.QaGeneratorUI1.Location = new System.Drawing.Point(196, 199);
            this.QaGeneratorUI1.Name = "QaGeneratorUI1";
            this.QaGeneratorUI1.Size = new System.Drawing.Size(218, 115);
            this.QaGeneratorUI1.TabIndex = 5;
            //
            // XmlGridEditor1
            //
            this.XmlGridEditor1.Location = new System.Drawing.Point(284, 310);
            this.XmlGridEditor1.Name = "XmlGridEditor1";
            this.XmlGridEditor1.Size = new System.Drawing.Size(117, 32);
            this.XmlGridEditor1.TabIndex = 4;
            //
            // EmissionsGeneratorUI1
            //
            this.EmissionsGeneratorUI1.Location = new System.Drawing.Point(6, 235);
            this.EmissionsGeneratorUI1.Name = "EmissionsGeneratorUI1";
            this.EmissionsGeneratorUI1.Size = new System.Drawing.Size(258, 79);
            this.EmissionsGeneratorUI1.TabIndex = 3;
            //
            // ConflictEditor1
            //
            this.ConflictEditor1.BackColor = System.Drawing.SystemColors.Control;
            this.ConflictEditor1.Location = new System.Drawing.Point(23, 187);
            this.ConflictEditor1.Name = "ConflictEditor1";
            this.ConflictEditor1.Size = new System.Drawing.Size(167, 51);
            this.ConflictEditor1.TabIndex = 2;
            //
            // UnitSettingsEditor1
            //
            this.UnitSettingsEditor1.Location = new System.Drawing.Point(23, 16);
            this.UnitSettingsEditor1.Name = "UnitSettingsEditor1";
            this.UnitSettingsEditor1.Size = new System.Drawing.Size(241, 165);
            this.UnitSettingsEditor1.TabIndex = 1;
            this.UnitSettingsEditor1.Visible = false;
            //
            // DocManager1
            //
            this.DocManager1.Location = new System.Drawing.Point(23, 16);
            this.DocManager1.Name = "DocManager1";
            this.DocManager1.Size = new System.Drawing.Size(241, 165);
            this.DocManager1.TabIndex = 1;
            this.DocManager1.Visible = false;
            //
            // lblNotImplemented
            //
            this.lblNotImplemented.AutoSize = true;
            this.lblNotImplemented.Location = new System.Drawing.Point(3, 0);
            this.lblNotImplemented.Name = "lblNotImplemented";
            this.lblNotImplemented.Size = new System.Drawing.Size(125, 13);
            this.lblNotImplemented.TabIndex = 0;
            this.lblNotImplemented.Text = "This item is not available.";
            this.lblNotImplemented.Visible = false;
            //
            // QualificationPercentUpdateUI1
            //
            this.QualificationPercentUpdateUI1.Location = new System.Drawing.Point(174, 87);
            this.QualificationPercentUpdateUI1.Name = "QualificationPercentUpdateUI1";
            this.QualificationPercentUpdateUI1.Size = new System.Drawing.Size(208, 73);
            this.QualificationPercentUpdateUI1.TabIndex = 6;
            //
            // MenuStrip1
            //
            this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.FileToolStripMenuItem, this.ToolsToolStripMenuItem, this.HelpToolStripMenuItem });
            this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Size = new System.Drawing.Size(754, 24);
            this.MenuStrip1.TabIndex = 1;
            this.MenuStrip1.Text = "MenuStrip1";
            //
            // FileToolStripMenuItem
            //
            this.FileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.ExitToolStripMenuItem });
            this.FileToolStripMenuItem.Name = "FileToolStripMenuItem";
            this.FileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.FileToolStripMenuItem.Text = "File";
            //
            // ExitToolStripMenuItem
            //
            this.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem";
            this.ExitToolStripMenuItem.Size = new System.Drawing.Size(93, 22);
            this.ExitToolStripMenuItem.Text = "Exit";
            //
            // ToolsToolStripMenuItem
            //
            this.ToolsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem, this.ViewXMLFileInTreeGridToolStripMenuItem });
            this.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem";
            this.ToolsToolStripMenuItem.Size = new System.Drawing.Size(46, 20);
            this.ToolsToolStripMenuItem.Text = "Tools";
            //
            // LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem
            //
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Enabled = false;
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Name = "LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem";
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Size = new System.Drawing.Size(305, 22);
            this.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Text = "Load Emissions Data from XML into Cedar...";
            //
            // ViewXMLFileInTreeGridToolStripMenuItem
            //
            this.ViewXMLFileInTreeGridToolStripMenuItem.Enabled = false;
            this.ViewXMLFileInTreeGridToolStripMenuItem.Name = "ViewXMLFileInTreeGridToolStripMenuItem";
            this.ViewXMLFileInTreeGridToolStripMenuItem.Size = new System.Drawing.Size(305, 22);
            this.ViewXMLFileInTreeGridToolStripMenuItem.Text = "View XML File...";
            //
            // HelpToolStripMenuItem
            //
            this.HelpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.AboutToolStripMenuItem, this.MessagesToolStripMenuItem });
            this.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem";
            this.HelpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.HelpToolStripMenuItem.Text = "Help";
            //
            // AboutToolStripMenuItem
            //
            this.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem";
            this.AboutToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.AboutToolStripMenuItem.Text = "About";
            //
            // OpenXMLFileDialog
            //
            this.OpenXMLFileDialog.DefaultExt = "xml";
            this.OpenXMLFileDialog.Filter = "XML files|*.xml|All files|*.*";
            //
            // BackgroundWorkerQualifications
            //
            this.BackgroundWorkerQualifications.WorkerReportsProgress = true;
            this.BackgroundWorkerQualifications.WorkerSupportsCancellation = true;
            //
            // MessagesToolStripMenuItem
            //
            this.MessagesToolStripMenuItem.Name = "MessagesToolStripMenuItem";
            this.MessagesToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.M | System.Windows.Forms.Keys.Control;
            this.MessagesToolStripMenuItem.Size = new System.Drawing.Size(224, 26);
            this.MessagesToolStripMenuItem.Text = "Messages";
            this.MessagesToolStripMenuItem.Click += MessagesToolStripMenuItem_Click;
            //
            // MainForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(754, 504);
            this.Controls.Add(this.MainSplitContainer);
            this.Controls.Add(this.MenuStrip1);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.KeyPreview = true;
            this.MainMenuStrip = this.MenuStrip1;
            this.Name = "Main";
            this.Text = "Breeze75";
            this.MainSplitContainer.Panel1.ResumeLayout(false);
            this.MainSplitContainer.Panel2.ResumeLayout(false);
            this.MainSplitContainer.ResumeLayout(false);
            this.WorkspacePanel.ResumeLayout(false);
            this.WorkspacePanel.PerformLayout();
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.Shown += Main_Shown;
            this.Load += Main_Load;
            this.KeyDown += Main_KeyDown;
            this.VisibleChanged += Main_VisibleChanged;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
