/*
 * Runs the health monitor engine as a Windows service on its own worker thread. OnStart creates an
 * HMWorker, sets its ServiceShouldRun flag and starts a foreground thread on StartHealthMonitor.
 * That method builds the HMMain engine from the process command line, polls the flag once a
 * second, and disposes the engine when the flag is cleared. OnStop clears the flag and waits for
 * the thread. The flag is the only state the two threads share. Setup and shutdown steps are
 * written to the event log under a fixed source, which the static helpers can create or delete.
 */
using Lantarel.C6.HealthMonitor.Engine;
using Lantarel.C6.Messages;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Threading;

namespace Lantarel.C6.HealthMonitor.Service
{
    public class HealthMonitorService : System.ServiceProcess.ServiceBase
    {
        /// <summary>
        /// Set by OnStart and cleared by OnStop; it is the worker whose flag OnStop flips.
        /// </summary>
        private HMWorker mHMWorker;
        private Thread mWorkerThread;
        private IContainer components = null;

        public HealthMonitorService()
        {
            InitializeComponent();
        }

        protected override void OnStart(string[] args)
        {
            mHMWorker = new HMWorker();
            mHMWorker.ServiceShouldRun = true;
            ThreadStart starter = mHMWorker.StartHealthMonitor;
            mWorkerThread = new Thread(starter);
            // A foreground thread keeps the process alive until StartHealthMonitor returns.
            mWorkerThread.IsBackground = false;
            mWorkerThread.Name = "C6HM Service Main Thread";
            mWorkerThread.Start();
        }
        protected override void OnStop()
        {
            if (mHMWorker != null && mWorkerThread != null)
            {
                mHMWorker.ServiceShouldRun = false;
                // Waits at most 62 seconds. The worker sees the cleared flag within about one
                // second, so most of that time is left for disposing the engine. The worker
                // reference is cleared even if the wait times out.
                mWorkerThread.Join(62000);
                mHMWorker = null;
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // HealthMonitorService
            //
            this.components = new System.ComponentModel.Container();
            this.ServiceName = "HealthMonitorService";
        }

        #endregion

    }

    internal class HMWorker
    {

        public const string EventLogSource = "Cedar 6 Health Monitor Service";
        public const string EventLogName = "Cedar 5 Services";

        private HMMain mMainEngine;
        /// <summary>
        /// Starts true, so the loop runs even if the owner never sets it. Only clearing it ends the
        /// loop.
        /// </summary>
        private bool mServiceShouldRun = true;

        public bool ServiceShouldRun { get { return mServiceShouldRun; } set { mServiceShouldRun = value; } }

        public void StartHealthMonitor()
        {
            // Affects the whole service process, not just this thread.
            Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.AboveNormal;
            if (mMainEngine == null)
            {
                try
                {
                    // The engine gets the full command line of the process as one string.
                    mMainEngine = new HMMain(ZZAppInfo.CommandLine());
                }
                catch (Exception ex)
                {
                    WriteToEventLog("Can't instantiate Lantarel.C6.HealthMonitor.Engine.HMMain class. [C6HMSVC-0001] " + GetExceptionMessages(ex), EventLogEntryType.Error);
                    // A null engine makes the block below skip, so the method returns and the
                    // worker thread ends without polling.
                    mMainEngine = null;
                }
            }
            if (mMainEngine != null)
            {
                WriteToEventLog("HealthMonitor instance setup succeeded. [C6HMSVC-0002]", EventLogEntryType.Information);
                MessageRaising.RaiseMessage(SeverityLevel.Application, "C6HMSVC-0003", "Service setup succeeded.");
                // Polls once a second, which bounds how quickly OnStop's request is noticed.
                while (ServiceShouldRun)
                {
                    Thread.Sleep(1000);
                }
                MessageRaising.RaiseMessage(SeverityLevel.Application, "C6HMSVC-0004", "===== Service is stopping... ==============================");
                WriteToEventLog("HealthMonitor stopping... [C6HMSVC-0005]", EventLogEntryType.Information);
                try
                {
                    try
                    {
                        // A failure while disposing is logged and not rethrown, so the thread
                        // still ends normally.
                        mMainEngine.Dispose();
                    }
                    catch (Exception ex2)
                    {
                        WriteToEventLog("Exception occured while disposing IOS instance. [C6HMSVC-0006] " + GetExceptionMessages(ex2), EventLogEntryType.Error);
                    }
                }
                finally
                {
                    // Runs even if writing the dispose error to the event log fails.
                    mMainEngine = null;
                }
            }
        }

        public static void CreateEventLogSource()
        {
            try
            {
                // Checks first so an existing source is left as it is.
                if (!EventLog.SourceExists(EventLogSource))
                {
                    EventLog.CreateEventSource(EventLogSource, EventLogName);
                }
            }
            catch (Exception ex)
            {
                // Failures are shown in a message box only when a user session can see it.
                // Otherwise they are dropped.
                if (Environment.UserInteractive)
                {
                    System.Windows.Forms.MessageBox.Show("Can't create event log source. [C6HMSVC-0007] " + GetExceptionMessages(ex), ZZAppInfo.ApplicationName(), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
            }
        }

        public static void DeleteEventLogSource()
        {
            try
            {
                if (EventLog.SourceExists(EventLogSource))
                {
                    EventLog.DeleteEventSource(EventLogSource);
                }
            }
            catch (Exception ex)
            {
                if (Environment.UserInteractive)
                {
                    System.Windows.Forms.MessageBox.Show("Can't delete event log source. [C6HMSVC-0008] " + GetExceptionMessages(ex), ZZAppInfo.ApplicationName(), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
            }
        }
        /// <summary>
        /// Swallows every logging failure, for example a missing source, so logging never stops the
        /// worker. The event ID defaults to 0.
        /// </summary>
        internal void WriteToEventLog(string eventMsg, EventLogEntryType eventType, int eventID = 0)
        {
            try
            {
                EventLog.WriteEntry(EventLogSource, eventMsg, eventType, eventID);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Joins the messages of the whole InnerException chain, outermost first, with no
        /// separator. An exception "A" with inner "B" gives "AB".
        /// </summary>
        protected static string GetExceptionMessages(Exception ex)
        {
            string s = ex.Message;
            if (ex.InnerException != null)
                s = s + GetExceptionMessages(ex.InnerException);
            return s;
        }

    }
}

internal static class ZZAppInfo
{
    public static string ApplicationName()
    {
        // Simple assembly name, used as the message box caption.
        return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
    }

    public static string CommandLine()
    {
        return System.Environment.CommandLine;
    }
}
