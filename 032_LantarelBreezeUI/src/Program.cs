/*
 * Starts the desktop program in one of four modes, chosen from the command-line arguments.
 * Settings from a previous version are migrated once. Then any argument containing "?" shows a
 * help box, and a single argument naming an existing file opens the XML viewer. Three or more
 * arguments are passed to AutoGenEM.Run. Every other case, including a declined automatic run,
 * opens the main form with global exception handlers. Any exception that escapes is shown in a
 * critical message box tagged BUI-0058.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace Lantarel.Breeze.UI
{
    public class Program
    {
        /// <summary>
        /// Stays null until the main form is constructed, so the UI exception handler silently
        /// drops exceptions raised before then.
        /// </summary>
        static Main mMainForm;

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            try
            {
                Xceed.SmartUI.Licenser.LicenseKey = "YOUR-SMARTUI-LICENSE-KEY";
                Xceed.Grid.Licenser.LicenseKey = "YOUR-GRID-LICENSE-KEY";

                // Bring over the settings of a previous version once, if there are any.
                try
                {
                    // IsUpgraded stops the migration from repeating on later launches. It runs
                    // only when a previous version stored a FacilityFile value.
                    if (!Properties.Settings1.Default.IsUpgraded && Properties.Settings1.Default.GetPreviousVersion("FacilityFile") != null)
                    {
                        Properties.Settings1.Default.Upgrade();
                        Properties.Settings1.Default.IsUpgraded = true;
                        // Saving here persists both the upgraded values and the IsUpgraded flag,
                        // so the check fails on the next start.
                        Properties.Settings1.Default.Save();
                    }
                }
                catch (NotImplementedException)
                {
                    // Mono keeps no settings of earlier versions (GetPreviousVersion is not implemented there).
                }
                // Element 0 is the executable path, so "app.exe /?" gives a length of 2 and user
                // arguments start at index 1.
                string[] cmdLineParams = Environment.GetCommandLineArgs();
                // e.g., /?
                if (cmdLineParams.Length > 1)
                {
                    for (int nx = 1; nx < cmdLineParams.Length; nx++)
                    {
                        // The match is a substring test on every argument, so "/?", "-?" and
                        // "help?" all show the help box, and it wins over every other mode.
                        if (cmdLineParams[nx].Contains("?"))
                        {
                            ShowHelpMsgbox();
                            return;
                        }
                    }
                }
                // assume we're launching to view an xml file
                if (cmdLineParams.Length == 2)
                {
                    // For "app.exe C:\data\file.xml" this is the path. If no such file exists,
                    // execution falls through to the main form, because a length of 2 never
                    // reaches the automatic branch.
                    var fileName = cmdLineParams[1];
                    if (File.Exists(fileName))
                    {
                        var xmlViewer = new XMLViewer();
                        xmlViewer.LoadXML(fileName);
                        Application.Run(xmlViewer);
                        return;
                    }
                }
                // e.g., /autoEM /oris=012345 /unit=CT1 [/y=2017] /q=-1 [/dest="C:\folder\012345_CT1_{YYYY}q{Q}.xml"]
                if (cmdLineParams.Length >= 4)
                {
                    // AutoGenEM.Run may assign a form through the ref parameter. If it returns
                    // false, startup continues to the main form.
                    Form f = null;
                    if (AutoGenEM.Run(ref f))
                    {
                        // if there's a specific form to show, fire it off
                        if (f != null)
                        {
                            Application.Run(f);
                        }
                        return;
                    }
                }
                // The handlers are registered only on the main-form path, so the viewer and
                // automatic modes rely on the outer catch alone.
                Application.ThreadException += new ThreadExceptionEventHandler(MyApplication_UIThreadException);
                // This call must precede creating any control, which is why it comes before the
                // Main constructor. CatchException routes UI-thread exceptions to ThreadException
                // instead of terminating.
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
                AppDomain.CurrentDomain.UnhandledException += new System.UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
                mMainForm = new Main();
                Application.Run(mMainForm);
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.Interaction.MsgBox(ex.Message + " [BUI-0058]", Microsoft.VisualBasic.MsgBoxStyle.Critical, "breez75");
            }
        }

        static void MyApplication_UIThreadException(object sender, ThreadExceptionEventArgs e)
        {
            // UI-thread exceptions are reported in the main form's message area in red rather than
            // in a dialog, so the form stays open.
            if (mMainForm != null)
                mMainForm.RaiseMsg("[BUI-0102] UI exception: " + e.Exception.Message, System.Drawing.Color.Red);
        }

        static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // This handler covers exceptions from non-UI threads, showing the full exception text,
            // including its stack, in a modal box.
            Microsoft.VisualBasic.Interaction.MsgBox("Unhandled exception. [BUI-0017] " + e.ExceptionObject.ToString(), Microsoft.VisualBasic.MsgBoxStyle.Critical, "breez75");
        }

        private static void ShowHelpMsgbox()
        {
            // The text is built line by line and shown in one information message box. It is never
            // written to the console.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.AppendLine("TO VIEW AN XML FILE");
            sb.AppendLine("\"path\\filename.xml\"");
            sb.AppendLine();
            sb.AppendLine("TO CREATE AN ECMPS EMISSION FILE");
            sb.AppendLine("/autoEM /oris=012345 /uspid=CT-1 [[/y=2010 /q=3] | /q=-1] [/file=\"path\\filename.json\" [/copy]]");
            sb.AppendLine("    /oris=     ORIS code (required)");
            sb.AppendLine("    /unit=     unit/stack/pipe ID (required)");
            sb.AppendLine("    /y=        year to process");
            sb.AppendLine("    /q=        quarter to process -4..4 (required)");
            sb.AppendLine("            0 = current quarter");
            sb.AppendLine("            -1 = previous quarter (default)");
            sb.AppendLine("            -2 = 2 quarters back");
            sb.AppendLine("    /dest=     file to create (optional); may include {Q}, {YY},");
            sb.AppendLine("    {YYYY}, {ORIS}, {UNIT}, {GENDATETIME}");
            sb.AppendLine("    /copy      If an official or candidate emission file exists already");
            sb.AppendLine("    exists, just copy the existing file to the specified file (optional)");
            sb.AppendLine("    /nocomments   remove any comments from the XML emissions file (optional)");
            sb.AppendLine();
            sb.AppendLine("(To generate ECMPS files, the facility/unit info must already be configured.)");
            sb.AppendLine();
            sb.AppendLine("EXAMPLE - Create ECMPS emission file for current quarter:");
            sb.AppendLine("/autoEM /oris=012345 /uspid=CT1 /q=0 /dest=\"C:\\folder\\012345_CT1_{YYYY}q{Q}.json\"");
            sb.AppendLine();
            sb.AppendLine("EXAMPLE - Create ECMPS emission file for previous quarter:");
            sb.AppendLine("/autoEM /oris=012345 /uspid=CT1 /q=-1 /dest=\"C:\\folder\\012345_CT1_{YYYY}q{Q}.json\" /copy");

            Microsoft.VisualBasic.Interaction.MsgBox(sb.ToString(), Microsoft.VisualBasic.MsgBoxStyle.Information, "breez75 Command Line Examples");
        }
    }
}
