/*
 * Monitors the health of the local DAS and, when a redundant pair is configured, of the remote
 * DAS, and schedules the database sync stored procedures between them. The constructor does the
 * setup that must succeed and throws otherwise: it loads INI settings, opens the main and sync
 * logs, connects the local DBIL, reads alarm delays and registers repeating clock intervals. The
 * first local health tick then does a one-time setup: it reads the redundant-pair layout from
 * every INI entry, raises configuration alarms, registers the compare and merge intervals and
 * connects a remote DBIL. Each health tick reads CurrentHealth records, decides overall health,
 * raises or clears a delayed alarm and writes summary items to the local realtime database.
 * Compare and merge runs take turns through mNextOpToLaunch, run on background tasks guarded by
 * in-progress flags, and combine their failure flags into the sync-failed alarms and the sync log.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Lantarel.C6.Messages;
using Lantarel.C6.DBIL.F40;
using Lantarel.C6.Clock;
using System.Threading;
using System.IO;
using System.Diagnostics;
using System.Xml;

namespace Lantarel.C6.HealthMonitor.Engine
{
  /// <summary>
  /// Hard setup failures throw from the constructor. Setup done in the first local health tick can
  /// fail without an exception; the instance then stays alive with health checks switched off.
  /// </summary>
  public class HMMain : IDisposable
  {
    /// <summary>
    /// Whose turn it is among the sync stored procedures. Unknown is only the starting value;
    /// UpdateNextOpToLaunch treats it like a finished merge when choosing the first real turn.
    /// </summary>
    private enum RedundantDBOperation
    {
      Unknown = 0,
      Compare =1,
      Merge=2
    }

    #region Private Members

    /// <summary>
    /// Created in the constructor and used for every local read and write, including the summary
    /// items written about the remote DAS.
    /// </summary>
    private DBILMain mDBILLocal = null;
    /// <summary>
    /// Created only when both the local and remote roles read during initialization are not
    /// Standalone. It connects just the remote Alarms and Realtime databases.
    /// </summary>
    private DBILMain mDBILRemote = null;
    /// <summary>
    /// Built with two null arguments in the constructor before anything else, because
    /// ConstructorCore and the first-check setup register all intervals on it.
    /// </summary>
    private ClockIntervals mIntervals = null;
    private ClockInterval mRestartLogFileInterval = null;
    private ClockInterval mCheckHealthStatusLocalDasInterval = null;
    private ClockInterval mCheckHealthStatusRemoteDasInterval = null;
    /// <summary>
    /// Registered only on a secondary DAS with compare enabled and a clean INI read; null in every
    /// other case.
    /// </summary>
    private ClockInterval mDBSyncCompareOpsLaunchInterval = null;
    /// <summary>
    /// Registered only when merge is enabled and the INI read was clean; both primary and secondary
    /// use it.
    /// </summary>
    private ClockInterval mDBSyncMergeOpsLaunchInterval = null;
    /// <summary>
    /// Set by LaunchDBCompareOps before it awaits the stored procedure and cleared in its finally
    /// block. A launch that finds it set returns at once, so one compare runs at a time.
    /// </summary>
    private bool mDBSyncCompareOpsCallInProgress = false;
    /// <summary>
    /// Counts compare-interval expiries and stops at 10, so the value cannot overflow, and "6"
    /// marks one single expiry.
    /// </summary>
    private int mDBSyncCompareOpsLaunchIntervalExpiredCount = 0;
    /// <summary>
    /// Primary and secondary merges each have their own busy flag, because each runs its own
    /// launcher method.
    /// </summary>
    private bool mDBSyncMergeOpsPrimaryCallInProgress = false;
    private bool mDBSyncMergeOpsSecondaryCallInProgress = false;
    /// <summary>
    /// Set by the compare interval on its schedule. It is cleared only after a compare returns a
    /// result other than NoWorkToDo, so a run with nothing to do leaves the request pending.
    /// </summary>
    private bool mNeedToForceUserConfigSync = false;
    private RedundantDBOperation mNextOpToLaunch = RedundantDBOperation.Unknown;

    /// <summary>
    /// Default of 1200 seconds (20 minutes). It is replaced only when the config lookup gives a
    /// value greater than zero.
    /// </summary>
    internal int AlarmInitialDelay_Local { get; private set; } = 1200;  // Time in seconds that a health fault must be present before an alarm will be created on the local DAS
    /// <summary>
    /// Default of 2400 seconds (40 minutes), replaced the same way as the local delay.
    /// </summary>
    internal int AlarmInitialDelay_Remote { get; private set; } = 2400;    // Time in seconds that a health fault must be present before an alarm will be created on the remote DAS

    /// <summary>
    /// Locks every use of mMainLogFile. StartLog swaps the file while interval and task threads may
    /// be writing to it.
    /// </summary>
    private readonly object mMainLogFileLockObject = new object();
    private ZZLogFile mMainLogFile = null;
    /// <summary>
    /// Locks every use of mSyncLogFile, for the same reason as the main log lock.
    /// </summary>
    private readonly object mSyncLogFileLockObject = new object();
    private ZZLogFile mSyncLogFile = null;
    /// <summary>
    /// Loaded read-only in ConstructorCore. SiteID, the log directory and every connection string
    /// of the local DAS come from it.
    /// </summary>
    private ZZSelectedDahs mSelectedLocalDas = null;

    // first health check initialization fields.
    private bool mConstructorCalled = false;
    /// <summary>
    /// Set before the setup attempt, so a setup that fails is never tried again in this process.
    /// </summary>
    private bool mInitializationPerformed = false;
    /// <summary>
    /// Gates both health-check handlers; false keeps every health check off.
    /// </summary>
    private bool mInitializationSuccessful = false;
    /// <summary>
    /// Stays Standalone unless ReadDasSetupFromIniFile finds a valid pair. Any configuration
    /// problem sets it back to Standalone.
    /// </summary>
    private ZZIniFileWrapper.RedundantDasRoleOptions mLocalDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
    private ZZIniFileWrapper.RedundantDasRoleOptions mRemoteDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
    private string mRemoteDasComputerName = "";
    private bool mDataSyncStagingEnabled = false;
    private bool mDataSyncCompareEnabled = false;
    private bool mDataSyncMergeEnabled = false;
    /// <summary>
    /// Empty unless the local DAS is Primary or Secondary and the remote INI entry gives a
    /// non-blank Alarms string.
    /// </summary>
    private string mConnStrRemoteDasAlarmsDB = "";
    /// <summary>
    /// Empty unless a valid pair is found. A blank remote Realtime string makes the local DAS
    /// Standalone instead.
    /// </summary>
    private string mConnStrRemoteDasRealtimeDB = "";

    /// <summary>
    /// Created in the constructor against the local DBIL, so sync failures can always raise an
    /// alarm locally.
    /// </summary>
    private HMDelayedAlarm SyncFailedAlarmLocal = null;
    /// <summary>
    /// Created only when the remote DBIL is set up. UpdateSyncFailureAlarm checks it for null.
    /// </summary>
    private HMDelayedAlarm SyncFailedAlarmRemote = null;

    /// <summary>
    /// Created on the first local tick whether or not setup succeeded. The sync interval handlers
    /// read its backup flag.
    /// </summary>
    private DasHealthStateData mLocalDasHealthState = null;
    /// <summary>
    /// Null unless both roles are not Standalone. A null value makes the remote health handler do
    /// nothing.
    /// </summary>
    private DasHealthStateData mRemoteDasHealthState = null;

    /// <summary>
    /// Each flag is set or cleared only by its own launcher and stays as it is until that operation
    /// runs again; UpdateSyncFailureAlarm ORs all three.
    /// </summary>
    private bool mSyncFailed_DBCompareOps = false;
    private bool mSyncFailed_DBMergeOpsPrimary = false;
    private bool mSyncFailed_DBMergeOpsSecondary = false;

    #endregion Private Members

    #region Constructor and DisposePattern

    private DateTime mPreviousCallTime = DateTime.MinValue;

    /// <summary>
    /// Parses the DAHS ID from the command line and hands it to ConstructorCore.
    /// </summary>
    public HMMain ( string cmdLine )
    {
      // Must exist before ConstructorCore, which adds intervals to it.
      mIntervals = new ClockIntervals(null, null);

      int dahsID = ZZCommandLineMethods.GetDAHSIDFromCommandLine(cmdLine);

      // Subscribes before setup so setup messages reach the log. Messages raised before StartLog
      // creates the log object are dropped, because WriteToLog skips a null log.
      MessageRaising.LantarelMessage += new MessageRaising.LantarelMessageEventHandler(MessageHandler);

      ConstructorCore(dahsID);
    }

    /// <summary>
    /// Sends every raised message to the main log and flushes each one to disk. ExtraTrace messages
    /// are written as bare text; all other levels include their severity.
    /// </summary>
    private void MessageHandler ( object sender , MessageEventArgs eventArgs )
    {
      bool flushToDisk = true;
      if ( eventArgs.Severity == SeverityLevel.ExtraTrace )
        WriteToLog(eventArgs.Text, flushToDisk);
      else
        WriteToLog(eventArgs.TextAndSeverity, flushToDisk);
    }

    /// <summary>
    /// Setup runs in a fixed order. The INI must load before the logs, because the log directory
    /// comes from it. The logs must exist before the settings are traced. The DBIL SiteID must be
    /// set before any connection test. Each failure, except reading the alarm delays, raises an
    /// error message and throws, so the caller never gets a half-built instance.
    /// </summary>
    protected void ConstructorCore ( int dahsID )
    {
      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0001", "Initializing...");
      // Guards against a second call on the same instance, since intervals and alarms would be
      // registered twice.
      if ( mConstructorCalled ) throw new InvalidOperationException("Cannot set up instance more than once. [C6HM-0002]");
      mConstructorCalled = true;

      // Construct the M2K site.
      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0003", "Loading INI file...");
      string alarmDesc;

      try
      {
        // Any load error is wrapped in a new exception, with the original kept as its inner
        // exception.
        mSelectedLocalDas = new ZZSelectedDahs(dahsID, readOnly: true);
      }
      catch ( Exception ex )
      {
        throw new Exception("Could not load Cedar INI file. [C6HM-0004]", ex);
      }

      // Both logs start here, after the settings that hold CedarLogsDir are loaded and before the
      // settings are traced.
      StartLog();
      StartSyncLog();

      // These starting values come from the selected DAS entry. ReadDasSetupFromIniFile overwrites
      // them during the first health check.
      mDataSyncStagingEnabled = mSelectedLocalDas.RedundantDASSyncStagingEnabled;
      mDataSyncCompareEnabled = mSelectedLocalDas.RedundantDASSyncCompareEnabled;
      mDataSyncMergeEnabled = mSelectedLocalDas.RedundantDASSyncMergeEnabled;

      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0005", "SiteID=" + mSelectedLocalDas.SiteID);
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0006", "CedarDir=" + mSelectedLocalDas.CedarDir);
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0007", "CedarLogsDir=" + mSelectedLocalDas.CedarLogsDir);
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0008", "CedarSystemDir=" + mSelectedLocalDas.CedarSystemDir);
      // Connection strings pass through HidePasswords, so password values never reach the log
      // file.
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0009", "SqlConnectionString_Alarms       =" + HidePasswords(mSelectedLocalDas.SqlConnectionString_Alarms));
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0010", "SqlConnectionString_Config       =" + HidePasswords(mSelectedLocalDas.SqlConnectionString_Config));
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0011", "SqlConnectionString_Data         =" + HidePasswords(mSelectedLocalDas.SqlConnectionString_Data));
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0012", "SqlConnectionString_DataShortTerm=" + HidePasswords(mSelectedLocalDas.SqlConnectionString_DataShortTerm));
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0013", "SqlConnectionString_Realtime     =" + HidePasswords(mSelectedLocalDas.SqlConnectionString_Realtime));
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0014", "AutoOutputEnabled=" + mSelectedLocalDas.AutoOutputEnabled.ToString());
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0080", "RedundantDasRole=" + mSelectedLocalDas.RedundantDasRole.ToString());
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0103", "RedundantDASSyncStagingEnabled=" + mSelectedLocalDas.RedundantDASSyncStagingEnabled.ToString());
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0104", "RedundantDASSyncCompareEnabled=" + mSelectedLocalDas.RedundantDASSyncCompareEnabled.ToString());
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0105", "RedundantDASSyncMergeEnabled=" + mSelectedLocalDas.RedundantDASSyncMergeEnabled.ToString());

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0015", "Initializing DBIL...");
      mDBILLocal = new DBILMain(ZZAppInfo.ApplicationName());
      mDBILLocal.AreExtraTraceMessagesEnabled = mSelectedLocalDas.ExtraTraceMsgsEnabled;

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0016", "Initializing DBIL SiteID...");
      // Registers all five local connection strings under the SiteID. The realtime database is
      // required, and no extra auto-output tables are added.
      if ( !mDBILLocal.SetupSiteID(mSelectedLocalDas.SiteID,
                                   mSelectedLocalDas.SqlConnectionString_Config,
                                   mSelectedLocalDas.SqlConnectionString_Alarms,
                                   mSelectedLocalDas.SqlConnectionString_Data,
                                   mSelectedLocalDas.SqlConnectionString_DataShortTerm,
                                   mSelectedLocalDas.SqlConnectionString_Realtime,
                                   realtimeDatabaseRequired: true,
                                   addTablesForAutoOutputDB: false) )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0017", "Cannot set up SiteID.");
        throw new Exception("Cannot set up SiteID. [C6HM-0018]");
      }

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0019", "Testing ConfigDB database connection...");
      // Tries again for up to about four minutes before giving up, so a SQL Server that is still
      // starting does not stop the monitor.
      if ( !ConstructorCore_TestConfigDBConnection() )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0020", "Cannot connect to Config database.");
        throw new Exception("Cannot connect to Config database. [C6HM-0021]");
      }

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0022", "Testing database connections...");
      // Tests the other local connections after the Config database is known to be reachable, and
      // lets DBIL try reconnecting.
      if ( !mDBILLocal.TestConnections2(SiteID, 
                                        attemptReconnection: true) )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0023", "Cannot connect to database(s).");
        throw new Exception("Cannot connect to database(s). [C6HM-0024]");
      }

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0025", "Initializing internal state...");
      // A failure here only logs an error. The class defaults of 1200 and 2400 seconds stay in
      // force.
      if ( !ConstructorCore_ReadAlarmDelays() )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0136", "Cannot read alarm delays from Config database; will use defaults");
      }

      Debug.Assert(true);

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0026", "Setting up intervals...");

      // Restarts both log files every 86400 intervalLength units, which is one day if the unit is
      // seconds, as the alarm-delay comments use.
      mRestartLogFileInterval = mIntervals.AddRepeatingInterval(86400 /*intervalLength*/, 0 /*localSequenceNumber*/, 1000 /*globalSequenceNumber*/, default(WhenToFireEnum), 0, "Restart HealthMon log file");
      mRestartLogFileInterval.IntervalExpired += new ClockInterval.IntervalExpiredEventHandler(mRestartLogFileInterval_IntervalExpired);

      // The local check is registered with interval length 15 and the remote check with 60. The
      // remote handler does nothing until this local handler has run its one-time setup.
      mCheckHealthStatusLocalDasInterval = mIntervals.AddRepeatingInterval(15 /*intervalLength*/, 10 /*localSequenceNumber*/, 1000 /*globalSequenceNumber*/, default(WhenToFireEnum), 0, "Check local DAS health status");
      mCheckHealthStatusLocalDasInterval.IntervalExpired += new ClockInterval.IntervalExpiredEventHandler(mCheckHealthStatusLocalDasInterval_IntervalExpired);

      mCheckHealthStatusRemoteDasInterval = mIntervals.AddRepeatingInterval(60 /*intervalLength*/, 11 /*localSequenceNumber*/, 1000 /*globalSequenceNumber*/, default(WhenToFireEnum), 0, "Check remote DAS health status");
      mCheckHealthStatusRemoteDasInterval.IntervalExpired += new ClockInterval.IntervalExpiredEventHandler(mCheckHealthStatusRemoteDasInterval_IntervalExpired);

      // The description names the local computer, which is the DAS that reports the sync failure.
      alarmDesc = "Redundant database synchronization failed on '$das$'. See Health Monitor log file.".Replace("$das$", mSelectedLocalDas.DahsComputerName);
      // Uses initialDelay 900 and reRepeatDelay 3600. SyncFailedAlarmRemote uses the same values.
      SyncFailedAlarmLocal = new HMDelayedAlarm( nameForMessages: "Sync Failed - Local", dbil: mDBILLocal, siteID: mSelectedLocalDas.SiteID,
                                            initialDelay: 900,
                                            reRepeatDelay: 3600,
                                            category: "DAS", severity: AlarmSeverityEnum.High, 
                                            alarmDesc: alarmDesc);

      MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0027", "Health Monitor setup completed successfully.");

      // Flushes both logs under their locks, so the setup trace is on disk before any interval
      // fires.
      if ( mMainLogFile != null )
      {
        lock ( mMainLogFileLockObject )
        {
          mMainLogFile.Flush();
        }
      }

      if ( mSyncLogFile != null )
      {
        lock ( mSyncLogFileLockObject )
        {
          mSyncLogFile.Flush();
        }
      }
    } // end of constructor

    /// <summary>
    /// Returns true on the first read-only connection that succeeds. Returns false when every
    /// attempt fails or the test throws.
    /// </summary>
    private bool ConstructorCore_TestConfigDBConnection ()
    {
      bool configDBTest = false;
      int testCount = 0;

      DateTime startOfTesting = ZZDateMethods.NowLocal();

      try
      {
        // Attempt 1 runs at once. Attempt 2 always runs about 10 seconds later, because testCount
        // < 2. Further attempts follow about every 10 seconds while no more than 240 seconds have
        // passed since the start, which is about 25 attempts when each test returns quickly.
        do
        {
          if ( testCount > 0 )
          {
            // Wait for about 10 seconds (40 * 250 ms)
            for ( int i = 1 ; i <= 40 ; i++ )
            {
              // Sleeps in 250 ms steps, 40 of them, for about 10 seconds in all.
              System.Threading.Thread.Sleep(250);
            }
          }
          // Counted before the test, so the first error message says "Attempt 1".
          testCount++;
          if ( mDBILLocal.TestConfigDBReadOnlyConnection(SiteID) )
          {
            configDBTest = true;
          }
          else
          {
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0028", "Attempt " + testCount.ToString() + ": can't connect (read-only) to Config database.");
          }
        } while ( !configDBTest &&
                  ( testCount < 2 ||
                    Math.Abs(ZZDateMethods.NowLocal().Ticks - startOfTesting.Ticks) <= 240 * TimeSpan.TicksPerSecond ) );

        return configDBTest;
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0029", "Could not test connection to Config database.", ex);
        return false;
      }
    }

    // Read the initial alarm delays from Cedar configuration.
    private bool ConstructorCore_ReadAlarmDelays ()
    {
      // Each delay that resolves to a positive number replaces its default. Zero means the default
      // stays. An exception from either lookup returns false and leaves any delay already set in
      // place.
      try
      {
        int delaySec;

        delaySec = ConstructorCore_ReadAlarmDelays_One("HM:HealthFault:AlarmInitialDelay:Local");
        if (delaySec > 0)
        {
          AlarmInitialDelay_Local = delaySec;
        }
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0137", $"Initial alarm delay for LOCAL DAS = {AlarmInitialDelay_Local} seconds");

        delaySec = ConstructorCore_ReadAlarmDelays_One("HM:HealthFault:AlarmInitialDelay:Remote");
        if (delaySec > 0)
        {
          AlarmInitialDelay_Remote = delaySec;
        }
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0138", $"Initial alarm delay for REMOTE DAS = {AlarmInitialDelay_Remote} seconds");

        return true;
      }
      catch (Exception ex)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0139", "Could not read alarm delays from Config database.", ex);

        return false;
      }
    }


    /// <summary>
    /// Looks in the Cedar config table first; the -9999 default stands for a missing record.
    /// Missing, unparseable or -1 values move the lookup on to UserConfig. If UserConfig is also
    /// missing or unparseable, it writes -1 there, overwriting any record. Only a positive result
    /// is returned; anything else gives 0. Example: Cedar missing and UserConfig "600" gives 600.
    /// Cedar "-1" and UserConfig missing writes -1 and gives 0, so the class default is kept.
    /// </summary>
    private int ConstructorCore_ReadAlarmDelays_One (string itemName)
    {
      try
      {
        // First look in Config database
        int delaySec;
        // The default string passed as the last argument is what ItemValue holds when no record
        // exists.
        ConfigLookupItem item = DBIL.CedarDBConfig.GetLookupRecord(SiteID, ConfigTableEnum.Cedar, ConfigCategories.C5LOOKUP.ToString(), itemName, (-9999).ToString());
        // A non-numeric value is logged and treated as missing (-9999).
        if (!int.TryParse(item.ItemValue, out delaySec))
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0140", "ConfigDB: " + itemName + " = '" + item.ItemValue + "'");
          delaySec = -9999;
        }
        else if (delaySec != -9999)
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0141", $"ConfigDB: {itemName} = {delaySec}");
        }

        // -1 is the value this method writes itself, so a -1 in the Cedar table also falls through
        // to UserConfig.
        if (delaySec == -9999 || delaySec == -1)  // -9999 = C5LOOKUP record is not in database;  -1 = handle default case
        {
          // Then look in UserConfig database
          item = DBIL.CedarDBConfig.GetLookupRecord(SiteID, ConfigTableEnum.UserConfig, ConfigCategories.C5LOOKUP.ToString(), itemName, (-9999).ToString());
          if (!int.TryParse(item.ItemValue, out delaySec))
          {
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0142", "UserConfigDB: " + itemName + " = '" + item.ItemValue + "'");
            delaySec = -9999;
          }
          else if (delaySec != -9999)
          {
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0143", $"UserConfigDB: {itemName} = {delaySec}");
          }

          // Writing -1 leaves a visible record that an operator can later set to a positive number
          // of seconds.
          if (delaySec == -9999)
          {
            // Not found anywhere, so write it to database.
            DBIL.CedarDBConfig.SaveLookupValue2(SiteID, ConfigTableEnum.UserConfig, ConfigCategories.C5LOOKUP.ToString(), itemName, (-1).ToString(),
                                                "Alarm delay, seconds; -1 = use default", overwritingExistingRecord: true);
          }
        }

        // Zero and negative values such as 0 or -5 all give 0, so the caller keeps its default.
        if (delaySec > 0)
        {
          return delaySec;
        }
        else
        {
          // Otherwise, use class defaults.
          return 0;
        }
      }
      catch (Exception ex)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0141", "Could not read UserConfig  item '" + itemName + "' from database", ex);
        // Any database error gives 0, so the default delay is kept.
        return 0;
      }
    }

    #endregion Constructor and Destructor

    #region Private methods

    /// <summary>
    /// Runs every local health tick. The first call does the one-time setup and builds the health
    /// state objects. Every call then checks the local DAS, but only if that setup succeeded.
    /// </summary>
    private void mCheckHealthStatusLocalDasInterval_IntervalExpired ( object sender , EventArgs e )
    {
      // Perform first-time initialization.  Do this only once.
      if ( !mInitializationPerformed )
      {
        // Marked as done before the attempt, so a setup that throws or returns false is not run
        // again and health checks stay off.
        mInitializationPerformed = true;

        // Sets the roles, remote computer name and sync flags used just below to build the state
        // objects.
        mInitializationSuccessful = PerformInitializationForFirstHealthCheck();

        // Create state object for local DAS
        mLocalDasHealthState = new DasHealthStateData(SiteID, mLocalDasRole, 
            false /*isRemoteDas*/, AlarmInitialDelay_Local,
            mSelectedLocalDas.DahsComputerName, mRemoteDasComputerName,
            DBIL, mDBILLocal);

        // Create state object for remote DAS
        if (mLocalDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Standalone && 
            mRemoteDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Standalone)
        {
          // The remote state object gets the remote DBIL, so its CurrentHealth reads go to the
          // remote Realtime database.
          mRemoteDasHealthState = new DasHealthStateData(SiteID, mRemoteDasRole, true /*isRemoteDas*/,
              AlarmInitialDelay_Remote,
              mRemoteDasComputerName, mSelectedLocalDas.DahsComputerName,
              DBIL, mDBILRemote);
        }
      }

      // Local health results are written to the local Realtime database.
      if ( mInitializationPerformed && mInitializationSuccessful )
      {
        CheckDasHealthStatus(mDBILLocal.CedarDBRealtime, SiteID, mLocalDasHealthState);
      }
    }

    /// <summary>
    /// Does nothing until the local handler has run setup, and nothing at all in Standalone mode.
    /// The remote state reads from the remote database, while the summary items about it go to the
    /// local Realtime database.
    /// </summary>
    private void mCheckHealthStatusRemoteDasInterval_IntervalExpired ( object sender , EventArgs e )
    {
      if ( mInitializationPerformed && mInitializationSuccessful && mRemoteDasHealthState != null)
      {
        CheckDasHealthStatus(mDBILLocal.CedarDBRealtime, SiteID, mRemoteDasHealthState);
      }
    }

    /// <summary>
    /// Returns the INI result. Alarms and the later rewrite of static records do not change it; a
    /// failed remote SetupSiteID makes it false. Exceptions are logged and give false.
    /// </summary>
    private bool PerformInitializationForFirstHealthCheck ()
    {
      try
      {
        bool iniFileOk, foundConfigFault;
        // Overwrites the role, name, sync-flag and connection-string fields that the constructor
        // set.
        iniFileOk = ReadDasSetupFromIniFile(mSelectedLocalDas,
                                            out mLocalDasRole,
                                            out mRemoteDasComputerName,
                                            out mDataSyncStagingEnabled,
                                            out mDataSyncCompareEnabled,
                                            out mDataSyncMergeEnabled,
                                            out mRemoteDasRole,
                                            out mConnStrRemoteDasAlarmsDB,
                                            out mConnStrRemoteDasRealtimeDB,
                                            out foundConfigFault);

        // Only one of the three branches raises alarms. Compare and merge are set up only after a
        // clean read with no config problem.
        if ( !iniFileOk )  // may or may not be a fault
        {
          ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Health Monitor cannot start correctly. See Health Monitor log file.", "C6HM-0030");
        }
        else if ( foundConfigFault )
        {
          ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Redundant DAS configuration is incorrect. See Health Monitor log file.", "C6HM-0031");
        }
        else
        {
          // Disabled staging raises its own alarm, but compare and merge are still set up on their
          // own flags.
          if ( !mDataSyncStagingEnabled )
          {
            ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Redundant database synchronization is disabled. See Health Monitor log file.", "C6HM-0106");
            MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6HM-0107", "Database sync STAGING is disabled in Cedar INI file; staging operations in database will be disabled <<<<<<<<<<<<<<<<<<<<<<<<");
          }

          // Compare is scheduled only when the selected DAS entry's role is Secondary.
          if ( mDataSyncCompareEnabled )
          {
            // Only the secondary DAS checks whether primary and secondary databases are in sync.
            if ( mSelectedLocalDas.RedundantDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
            {
              // Compare and merge both use interval length 60 and local sequence 20; their global
              // sequence numbers are 1000 and 1001.
              mDBSyncCompareOpsLaunchInterval = mIntervals.AddRepeatingInterval(60 /*intervalLength*/, 20 /*localSequenceNumber*/, 1000 /*globalSequenceNumber*/, default(WhenToFireEnum), 0, "Launch database sync comparison ops");
              mDBSyncCompareOpsLaunchInterval.IntervalExpired += new ClockInterval.IntervalExpiredEventHandler(mDBSyncCompareOpsLaunchInterval_IntervalExpired);
            }
            else
            {
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0102", "Will not attempt to launch database sync comparison operations on this DAS because it is not the secondary DAS <<<<<<<<<<<<<<<<<<<<<<<<");
            }
          }
          else
          {
            ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Redundant database synchronization is disabled. See Health Monitor log file.", "C6HM-0094");
            MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6HM-0095", "Database sync COMPARE is disabled in Cedar INI file; will not attempt to launch database sync comparison operations <<<<<<<<<<<<<<<<<<<<<<<<");
          }

          if ( mDataSyncMergeEnabled )
          {
            // Both primary and secondary can perform this sync operation
            mDBSyncMergeOpsLaunchInterval = mIntervals.AddRepeatingInterval(60 /*intervalLength*/, 20 /*localSequenceNumber*/, 1001 /*globalSequenceNumber*/, default(WhenToFireEnum), 0, "Launch database sync merge ops");
            mDBSyncMergeOpsLaunchInterval.IntervalExpired += new ClockInterval.IntervalExpiredEventHandler(mDBSyncMergeOpsLaunchInterval_IntervalExpired);
          }
          else
          {
            ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Redundant database synchronization is disabled. See Health Monitor log file.", "C6HM-0100");
            MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6HM-0101", "Database sync MERGE is disabled in Cedar INI file; will not attempt to launch database sync merge operations <<<<<<<<<<<<<<<<<<<<<<<<");
          }

          // Picks the first turn as if a merge had just finished. A secondary with compare enabled
          // starts with Compare; every other case starts with Merge.
          UpdateNextOpToLaunch(RedundantDBOperation.Unknown);
        }

        // Runs even after a failed INI read, so the DAS.* items show what the monitor is actually
        // using, such as role STANDALONE.
        WriteStaticCurrentHealthRecords();

        // Only initialize remote database connections if both DAS are active in the C6 system.

        if ( iniFileOk && 
             mLocalDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Standalone && 
             mRemoteDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Standalone )
        {
          MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0034", "Initializing remote DBIL...");
          mDBILRemote = new DBILMain(ZZAppInfo.ApplicationName());
          mDBILRemote.AreExtraTraceMessagesEnabled = mSelectedLocalDas.ExtraTraceMsgsEnabled;

          MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0035", "Initializing remote DBIL SiteID...");

          // Config and both Data connection strings are empty, because only the remote Alarms and
          // Realtime databases are used.
          if ( !mDBILRemote.SetupSiteID(SiteID,
                                        connstrConfigDB: "",
                                        connstrAlarmsDB: mConnStrRemoteDasAlarmsDB,
                                        connstrDataDB: "",     // data records are not transferred to the remote DAS
                                        connstrDataDB_ShortTerm: "",  // short-term data records are not transferred to the remote DAS
                                        connstrRealtimeDB: mConnStrRemoteDasRealtimeDB,
                                        realtimeDatabaseRequired: true,
                                        addTablesForAutoOutputDB: false) )
          {
            MessageRaising.RaiseMessage(SeverityLevel.Exception, "C6HM-0036", "Cannot set up SiteID.");
            // The method's result becomes false, so health checks stay off even though the local
            // setup worked.
            iniFileOk = false;
          }
          else
          {
            MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6HM-0037", "Testing remote database connection...");
            // Tests only the Alarms and Realtime connections. A failure is only logged. Later
            // remote reads then fail, which raises the "cannot determine health" alarm.
            if ( !mDBILRemote.TestConnections2(SiteID,
                                               testConfigDBConnection: false,
                                               testDataDBConnection: false,
                                               testDataSTDBConnection: false,
                                               attemptReconnection: true) )
            {
              MessageRaising.RaiseMessage(SeverityLevel.Exception, "C6HM-0038", "Cannot connect to remote database");
            }
          }

          // Uses the local computer name, because this alarm is written into the remote DAS's
          // Alarms database to report a failure on this DAS.
          string alarmDesc = "Redundant database synchronization failed on '$das$'. See Health Monitor log file.".Replace("$das$", mSelectedLocalDas.DahsComputerName);
          SyncFailedAlarmRemote = new HMDelayedAlarm( nameForMessages: "Sync Failed - Remote", dbil: mDBILRemote, siteID: mSelectedLocalDas.SiteID,
                                                 initialDelay: 900,
                                                 reRepeatDelay: 3600,
                                                 category: "DAS", severity: AlarmSeverityEnum.High, 
                                                 alarmDesc: alarmDesc);
        }

        return iniFileOk;
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0039", "Cannot initialize", ex);
        return false;
      }
    }

    /// <summary>
    /// Sets every output to Standalone, disabled or empty before any work, so an early return or
    /// exception leaves a non-redundant setup. Returns false for a missing or duplicate local
    /// entry, several remote candidates, or an exception. Role problems set foundConfigFault but
    /// still return true.
    /// </summary>
    private bool ReadDasSetupFromIniFile ( ZZSelectedDahs selectedDahs,
                                           out ZZIniFileWrapper.RedundantDasRoleOptions localDasRole,
                                           out string remoteDasComputerName,
                                           out bool dataSyncStagingEnabled,
                                           out bool dataSyncCompareEnabled,
                                           out bool dataSyncMergeEnabled,
                                           out ZZIniFileWrapper.RedundantDasRoleOptions remoteDasRole
                                           , out string connStrOtherDasAlarmsDB
                                           , out string connStrOtherDasRealtimeDB
                                           , out bool foundConfigFault
                                         )
    {
      bool ok = true;
      localDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
      remoteDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
      remoteDasComputerName = "";
      dataSyncStagingEnabled = false;
      dataSyncCompareEnabled = false;
      dataSyncMergeEnabled = false;
      connStrOtherDasAlarmsDB = "";
      connStrOtherDasRealtimeDB = "";
      foundConfigFault = false;

      try
      {
        string thisComputersName = Environment.MachineName;

        ZZIniFileWrapper localDasIni = null;
        ZZIniFileWrapper remoteDasIni = null;

        // Loads every DAHS entry defined in the INI. Entries that failed to load are skipped.
        IReadOnlyList<ZZIniFileWrapper> settingsList = ZZIniFileWrapper.LoadAllDefinedDahsEntries(readOnly: true, displayDahsLoadedMsg: true);
        foreach ( ZZIniFileWrapper dahsIni in settingsList )
        {
          if ( dahsIni.IniSuccessfullyLoaded )
          {
            // The local entry must match DAHS ID, SiteID (ignoring case) and computer name. The
            // computer name uses string.Equals, which is ordinal and case-sensitive.
            if ( dahsIni.DahsID == selectedDahs.DahsID &&
                  string.Equals(dahsIni.SiteID, selectedDahs.SiteID, StringComparison.OrdinalIgnoreCase) &&
                  string.Equals(dahsIni.DahsComputerName, selectedDahs.DahsComputerName))
            {
              if ( localDasIni == null ) 
                localDasIni = dahsIni;
              else
              {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "C6HM-0040", $"Found multiple INI sections with DAHS ID {selectedDahs.DahsID}");
                ok = false;
              }
            }
            else if ( dahsIni.DahsID != selectedDahs.DahsID &&
                      string.Equals(dahsIni.SiteID, selectedDahs.SiteID, StringComparison.OrdinalIgnoreCase))
            {
              // watch for definition of local DAS (by computer name), but redundant role is not set
              // this causes confusion
              if ( string.Equals(dahsIni.DahsComputerName, selectedDahs.DahsComputerName, StringComparison.OrdinalIgnoreCase) )
              {
                MessageRaising.RaiseMessage(SeverityLevel.Alert, "C6HM-0079", $"DahsComputerName is the same for DAS ID {selectedDahs.DahsID} and {dahsIni.DahsID}. Cannot use DAHS ID {dahsIni.DahsID} as a redundant DAS for site '{selectedDahs.SiteID}'.");
              }
              else if ( remoteDasIni == null )
                remoteDasIni = dahsIni;
              else
              {
                // Two possible partners for one site leave the pair undecided, so ok becomes
                // false.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "C6HM-0041", $"Found multiple INI sections that could specify the redundant DAS for site '{selectedDahs.SiteID}'");
                ok = false;
              }
            }
          }
        }

        if ( localDasIni == null )
        {
          MessageRaising.RaiseMessage(SeverityLevel.Critical, "C6HM-0042", $"Could not find INI sections for local DAS for site '{selectedDahs.SiteID}'");
          ok = false;
        }

        // Because ok is false here, the caller raises the "cannot start correctly" alarm, not the
        // configuration alarm.
        if ( ok == false )
        {
          foundConfigFault = true;
          return ok;
        }

        // Validate redundant DAS roles.

        if ( localDasIni.RedundantDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Standalone )
        {
          // A local DAS marked redundant but with no partner runs as Standalone.
          if ( remoteDasIni == null )
          {
            MessageRaising.RaiseMessage(SeverityLevel.Alert, "C6HM-0043", "Could not find INI sections for redundant DAS. Will assume local DAS is a standalone, non-redundant DAS.");
            foundConfigFault = true;
          }
          else if ( localDasIni.RedundantDasRole == remoteDasIni.RedundantDasRole )
          {
            MessageRaising.RaiseMessage(SeverityLevel.Alert, "C6HM-0044", "Primary and secondary DAS are assigned the same redundant DAS role. Will assume local DAS is a standalone, non-redundant DAS.");
            foundConfigFault = true;
          }
          else
          {
            // The only place localDasRole becomes Primary or Secondary, and it needs remoteDasIni
            // to be non-null.
            localDasRole = localDasIni.RedundantDasRole;
            remoteDasRole = remoteDasIni.RedundantDasRole;
            remoteDasComputerName = remoteDasIni.DahsComputerName;

            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0045", "  Local DAS Role  = " + localDasRole.ToString());
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0046", "  Local DAS ID    = " + localDasIni.DahsID.ToString());
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0047", "  Local DAS Name  = " + localDasIni.DahsComputerName);
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0048", "  Remote DAS Role = " + remoteDasRole.ToString());
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0049", "  Remote DAS ID   = " + remoteDasIni.DahsID.ToString());
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0050", "  Remote DAS Name = " + remoteDasComputerName);
          }
        }

        // Sync flags are taken only for a real pair member. A Standalone DAS keeps all three flags
        // false.
        if ( localDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Primary || 
             localDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        {
          dataSyncStagingEnabled = localDasIni.RedundantDASSyncStagingEnabled;
          dataSyncCompareEnabled = localDasIni.RedundantDASSyncCompareEnabled;
          dataSyncMergeEnabled = localDasIni.RedundantDASSyncMergeEnabled;
        }


        if ( localDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Primary || 
             localDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        {
          // remoteDasIni cannot be null here, because a Primary or Secondary role is set only when
          // a partner was found.
          string connStr = remoteDasIni.SqlConnectionString_Alarms;
          if ( string.IsNullOrWhiteSpace(connStr) )
          {
            // A blank Alarms string only logs an error; the remote DBIL then gets an empty Alarms
            // connection string.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0147", "Alarms connection string is blank. Cannot write alarms to other DAS.");
          }
          else
          {
            connStrOtherDasAlarmsDB = connStr;
          }

          connStr = remoteDasIni.SqlConnectionString_Realtime;
          if ( string.IsNullOrWhiteSpace(connStr) )
          {
            // The remote Realtime database is needed for remote health reads, so a blank string
            // makes this DAS Standalone.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0052", "Realtime connection string is blank. Will assume local DAS is a standalone, non-redundant DAS.");
            localDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
            foundConfigFault = true;
          }
          else
          {
            connStrOtherDasRealtimeDB = connStr;
          }
        }

        // Undoes any partial result. remoteDasRole and remoteDasComputerName keep their values,
        // but a Standalone local role alone stops the caller from any remote setup.
        if (foundConfigFault)
        {
          localDasRole = ZZIniFileWrapper.RedundantDasRoleOptions.Standalone;
          dataSyncStagingEnabled = false;
          dataSyncCompareEnabled = false;
          dataSyncMergeEnabled = false;
          connStrOtherDasAlarmsDB = "";
          connStrOtherDasRealtimeDB = "";
        }
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0053", "Cannot read DAS setup from INI file", ex);
        ok = false;
      }

      return ok;
    }

    /// <summary>
    /// Writes the rarely changing DAS.Role and DAS.Sync* items as one XML fragment into the local
    /// Realtime database. A failed update raises an alarm but still returns true; only an exception
    /// returns false.
    /// </summary>
    private bool WriteStaticCurrentHealthRecords ()
    {
      try
      {
        StringBuilder xmlData = new StringBuilder(200);
        // Fragment conformance lets the writer emit several top-level item elements without a root
        // element.
        XmlWriterSettings settings = new XmlWriterSettings() { ConformanceLevel = ConformanceLevel.Fragment };
        XmlWriter xmlRecord = XmlWriter.Create(xmlData, settings);

        ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.Role", false, null, mLocalDasRole.ToString()?.ToUpper());
        ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SyncStagingEnabled", false, mDataSyncStagingEnabled);
        ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SyncCompareEnabled", false, mDataSyncCompareEnabled);
        ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SyncMergeEnabled", false, mDataSyncMergeEnabled);

        // Closing flushes the writer into the StringBuilder; the text is read only after this.
        xmlRecord.Close();

        if ( !mDBILLocal.CedarDBRealtime.UpdateCurrentHealthMultiple(SiteID, xmlData.ToString()) )
        {
          ZZAlarmHelpers.WriteAlarm(DBIL, SiteID, "DAS", AlarmSeverityEnum.Medium, "Health Monitor cannot start correctly. See Health Monitor log file.", "C6HM-0144");
          MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0145", "Cannot write CurrentHealth records that rarely change");
        }
        return true;
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0146", "Cannot write CurrentHealth records that rarely change", ex);
        return false;
      }
    }

    /// <summary>
    /// Each expiry updates the forced-sync schedule, then launches a compare only when it is
    /// compare's turn. The compare must not fall in the top-of-hour window or overlap a backup on
    /// either side. Example: the sixth expiry sets the force flag, and from the tenth expiry on,
    /// any expiry at minute 15 sets it.
    /// </summary>
    private void mDBSyncCompareOpsLaunchInterval_IntervalExpired ( object sender , EventArgs e )
    {
      DateTime now = DateTime.Now;

      if ( mDBSyncCompareOpsLaunchIntervalExpiredCount < 10 )
      {
        mDBSyncCompareOpsLaunchIntervalExpiredCount++;
      }

      // To error on the side of caution, force synchronization of UserConfig database while Cedar app is not running
      // This is done 6 minutes after the Health Monitor is started and, from the 10th interval on, every hour at 15 minutes past

      if ( mDBSyncCompareOpsLaunchIntervalExpiredCount == 6 || 
           mDBSyncCompareOpsLaunchIntervalExpiredCount >= 10 && now.Minute == 15 )
      {
        mNeedToForceUserConfigSync = true;
      }

      // First, check if data synchronization is enabled.

      if ( mDataSyncCompareEnabled && mNextOpToLaunch == RedundantDBOperation.Compare )
      {
        // If the role read during setup is not Secondary, the turn passes on without a compare.
        if ( mLocalDasRole != ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        {
          UpdateNextOpToLaunch(RedundantDBOperation.Compare);
        }
        else
        {
          // Avoid the "flurry" of top of the hour activity before the DataRecorder splits out the next table
          if ( now.Minute >= 56 || now.Minute < 5 )
          {
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0116", "LaunchDBCompareOps: skip for top of hour");
          }
          else if ( mLocalDasHealthState.IsDbBackupInProgress )
          {
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0120", "LaunchDBCompareOps: skip because local database backup in progress");
          }
          else if ( mRemoteDasHealthState.IsDbBackupInProgress )
          {
            MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0121", "LaunchDBCompareOps: skip because remote  database backup in progress");
          }
          else
          {
            // Start compare ops asynchronously
            Task.Run(async () => await LaunchDBCompareOps().ConfigureAwait(false));
          }
        }
      }
      else
      {
        UpdateNextOpToLaunch(RedundantDBOperation.Compare);
      }
    }


    /// <summary>
    /// Runs the master compare stored procedure once. It records whether the run failed, hands the
    /// turn on only when real work was done, then updates the sync alarm and copies new sync-log
    /// rows to the sync log.
    /// </summary>
    private async Task LaunchDBCompareOps ()
    {
      AsyncCallResult result=null;

      // A compare from an earlier expiry is still running, so this launch ends without touching
      // any flag.
      if ( mDBSyncCompareOpsCallInProgress )
      {
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0109", "____COMPARE____ on secondary DAS STILL EXECUTING...");
        return;
      }

      try
      {
        string errorFlag = " **********";

        // Read once, so the flag logged, the flag passed and the clearing decision all use the
        // same value.
        bool forceUserConfigSync = mNeedToForceUserConfigSync;

        mDBSyncCompareOpsCallInProgress = true;

        if ( forceUserConfigSync )
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0119", "____COMPARE____ on secondary DAS STARTING with ForceUserConfigSync...");
        }
        else
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0082", "____COMPARE____ on secondary DAS STARTING...");
        }

        DateTime startTime = DateTime.Now;

        // Passes a timeout of 1800 seconds (30 minutes).
        result = await mDBILLocal.CedarDBRealtime.RunDataSyncCompareMasterStoredProcAsync(SiteID, forceUserConfigSync, timeoutSeconds: 1800 /*30 minutes*/);

        DateTime endTime = DateTime.Now;

        string resultText = result.Result.ToString();

        // Any result other than Success or NoWorkToDo counts as a failure.
        mSyncFailed_DBCompareOps = (result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.Success && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo);

        if ( !mSyncFailed_DBCompareOps )
        {
          // A null flag leaves the trailing asterisks out of the completion message.
          errorFlag = null;
        }

        // Logs the SQL exception text carried in the result for stored-procedure errors.
        if ( result != null && result.Result == AsyncCallResult.AsyncCallResultEnum.ExceptionErrorInStoredProcedure )
        {
          MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0133", "____COMPARE____ ERROR.  Sql call failed: '" + result.Exception.Message + "'");
          mSyncFailed_DBCompareOps = true;
        }

        // Example: a forced run that returns NoWorkToDo keeps the request, so the next compare is
        // forced again.
        if ( forceUserConfigSync && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo)
        {
          // Only turn off ForceUserConfigSync if actual work was done
          mNeedToForceUserConfigSync = false;
        }

        double deltaMSec = Math.Round(endTime.Subtract(startTime).TotalMilliseconds);

        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0083", $"____COMPARE____ on secondary DAS DONE. Result={resultText}, {deltaMSec} msec{errorFlag}");
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0084", "____COMPARE____ ERROR", ex);
        mSyncFailed_DBCompareOps = true;
      }
      finally
      {
        // The turn passes to merge only after a real result. A NoWorkToDo result, or an exception
        // that leaves result null, keeps compare as the next operation for the next minute.
        if ( result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo )
        {
          UpdateNextOpToLaunch(RedundantDBOperation.Compare);
        }

        // Cleared before the alarm and log updates, so a failure in those cannot block future
        // compares.
        mDBSyncCompareOpsCallInProgress = false;

        // Uses the compare flag just set together with the merge flags left by the last merges.
        UpdateSyncFailureAlarm();

        // Copies every sync-log row the database reports as new into the sync log file.
        WriteSyncLogRecords();
      }
    }

    /// <summary>
    /// Same gating as compare: merge must be enabled and it must be merge's turn, outside minutes
    /// 56 to 4, with no backup on either DAS. It then starts the merge method that matches the
    /// local role. A Standalone role starts nothing.
    /// </summary>
    private void mDBSyncMergeOpsLaunchInterval_IntervalExpired ( object sender , EventArgs e )
    {
      // First, check if data synchronization is enabled.

      if ( mDataSyncMergeEnabled && mNextOpToLaunch == RedundantDBOperation.Merge )
      {
        // Avoid the "flurry" of top of the hour activity before the DataRecorder splits out the next table
        DateTime now = DateTime.Now;

        if ( now.Minute >= 56 || now.Minute < 5 )
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0115", "LaunchDBMergeOps: skip for top of hour");
        }
        else if ( mLocalDasHealthState.IsDbBackupInProgress )
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0122", "LaunchDBMergeOps: skip because local database backup in progress");
        }
        else if ( mRemoteDasHealthState.IsDbBackupInProgress )
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0123", "LaunchDBMergeOps: skip because remote  database backup in progress");
        }
        else
        {
          // Start merge ops asynchronously
          if ( mLocalDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Primary )
          {
            Task.Run(async () => await LaunchDBMergeOpsPrimary().ConfigureAwait(false));
          }
          else if ( mLocalDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary)
          {
            Task.Run(async () => await LaunchDBMergeOpsSecondary().ConfigureAwait(false));
          }
        }
      }
      else
      {
        // Recomputes the turn as after a merge. That gives Compare on a secondary with compare
        // enabled, otherwise Merge again.
        UpdateNextOpToLaunch(RedundantDBOperation.Merge);
      }
    }

    /// <summary>
    /// Runs the merge stored procedure on the primary. It keeps its own busy flag and failure flag,
    /// and hands the turn on only when real work was done.
    /// </summary>
    private async Task LaunchDBMergeOpsPrimary ()
    {
      AsyncCallResult result = null;
      // The lower-case role name is used only in the log messages.
      string dasRole = mLocalDasRole.ToString().ToLower();

      if ( mDBSyncMergeOpsPrimaryCallInProgress )
      {
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0086", "____MERGE____ on " + dasRole + " DAS STILL EXECUTING...");
        return;
      }

      try
      {
        string errorFlag = " **********";

        mDBSyncMergeOpsPrimaryCallInProgress = true;

        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0087", "____MERGE____ on " + dasRole + " DAS STARTING...");

        DateTime startTime = DateTime.Now;

        // Merge is run against the local Realtime database with a timeout of 1800 seconds.
        result = await mDBILLocal.CedarDBRealtime.RunDataSyncMergeStoredProcAsync(SiteID, timeoutSeconds: 1800 /*30 minutes*/);

        DateTime endTime = DateTime.Now;

        string resultText = result.Result.ToString();

        // Same rule as compare: any result other than Success or NoWorkToDo counts as a failure.
        mSyncFailed_DBMergeOpsPrimary = (result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.Success && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo);

        if ( !mSyncFailed_DBMergeOpsPrimary )
        {
          errorFlag = null;
        }

        if ( result != null && result.Result == AsyncCallResult.AsyncCallResultEnum.ExceptionErrorInStoredProcedure )
        {
          MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0134", "____MERGE____ ERROR.  Sql call failed:  '" + result.Exception.Message + "'");
          mSyncFailed_DBMergeOpsPrimary = true;
        }

        double deltaMSec = Math.Round(endTime.Subtract(startTime).TotalMilliseconds);

        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0088", $"____MERGE____ on {dasRole} DAS DONE. Result={resultText}, {deltaMSec} msec{errorFlag}");
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0089", "____MERGE____ failed. ERROR", ex);
        mSyncFailed_DBMergeOpsPrimary = true;
      }
      finally
      {
        // The turn passes only after a real merge result.
        if ( result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo )
        {
          UpdateNextOpToLaunch(RedundantDBOperation.Merge);
        }

        // Cleared before the alarm and log updates, so a failure in those cannot block future
        // merges.
        mDBSyncMergeOpsPrimaryCallInProgress = false;

        UpdateSyncFailureAlarm();

        WriteSyncLogRecords();
      }
    }

    /// <summary>
    /// Runs the same merge stored procedure as the primary method, but with the secondary's busy
    /// and failure flags and messages. On a secondary, after real work, the turn can pass back to
    /// compare.
    /// </summary>
    private async Task LaunchDBMergeOpsSecondary ()
    {
      AsyncCallResult result=null;

      if ( mDBSyncMergeOpsSecondaryCallInProgress )
      {
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0090", "____MERGE____ on secondary DAS STILL EXECUTING...");
        return;
      }

      try
      {
        string errorFlag = " **********";

        mDBSyncMergeOpsSecondaryCallInProgress = true;

        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0091", "____MERGE____ on secondary DAS STARTING...");

        DateTime startTime = DateTime.Now;

        result = await mDBILLocal.CedarDBRealtime.RunDataSyncMergeStoredProcAsync(SiteID, timeoutSeconds: 1800 /*30 minutes*/);

        DateTime endTime = DateTime.Now;

        string resultText = result.Result.ToString();

        mSyncFailed_DBMergeOpsSecondary = (result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.Success && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo);

        if ( !mSyncFailed_DBMergeOpsSecondary )
        {
          errorFlag = null;
        }

        if ( result != null && result.Result == AsyncCallResult.AsyncCallResultEnum.ExceptionErrorInStoredProcedure )
        {
          MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0135", "____MERGE____ on secondary DAS ERROR.  Sql call failed: '" + result.Exception.Message + "'");
          mSyncFailed_DBMergeOpsSecondary = true;
        }

        double deltaMSec = Math.Round(endTime.Subtract(startTime).TotalMilliseconds);

        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0092", $"____MERGE____ on secondary DAS DONE. Result={resultText}, {deltaMSec} msec{errorFlag}");
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0093", "____MERGE____ on secondary DAS. ERROR", ex);
        mSyncFailed_DBMergeOpsSecondary = true;
      }
      finally
      {
        if ( result != null && result.Result != AsyncCallResult.AsyncCallResultEnum.NoWorkToDo )
        {
          UpdateNextOpToLaunch(RedundantDBOperation.Merge);
        }

        mDBSyncMergeOpsSecondaryCallInProgress = false;

        UpdateSyncFailureAlarm();

        WriteSyncLogRecords();
      }
    }

    /// <summary>
    /// Examples. On a secondary with both enabled, turns go Compare, Merge, Compare and so on. A
    /// primary with merge enabled always gets Merge. A secondary with only compare enabled always
    /// gets Compare.
    /// </summary>
    private void UpdateNextOpToLaunch ( RedundantDBOperation opJustLaunched )
    {
      if ( opJustLaunched == RedundantDBOperation.Compare )
      {
        if ( mDataSyncMergeEnabled )
        {
          mNextOpToLaunch = RedundantDBOperation.Merge;
        }
        else
        {
          mNextOpToLaunch = RedundantDBOperation.Compare;
        }
      }
      else  // merge op
      {
        // Compare is chosen only on a secondary, because the compare interval exists only there.
        if ( mDataSyncCompareEnabled && mLocalDasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        {
          mNextOpToLaunch = RedundantDBOperation.Compare;
        }
        else
        {
          mNextOpToLaunch = RedundantDBOperation.Merge;
        }
      }
    }

    /// <summary>
    /// Raises both sync-failed alarms when any of the three failure flags is set, and clears them
    /// only when all three are clear.
    /// </summary>
    private void UpdateSyncFailureAlarm ()
    {
      bool allSyncOperationsOk = (mSyncFailed_DBCompareOps == false &&
                                  mSyncFailed_DBMergeOpsPrimary == false &&
                                  mSyncFailed_DBMergeOpsSecondary == false);

      SyncFailedAlarmLocal.Update(!allSyncOperationsOk, "C6HM-0124", null);

      if ( SyncFailedAlarmRemote == null )
      {
        if ( !allSyncOperationsOk )
        {
          // Reports a failure only while the remote alarm cannot be written; a clear result stays
          // silent.
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6HM-0148", "Cannot create alarm on remote DAS; DBIL not available");
        }
      }
      else
      {
        // The location includes the local computer name, so the remote DAS can tell which partner
        // reported it.
        SyncFailedAlarmRemote.Update(!allSyncOperationsOk, "C6HM-0149(" + mSelectedLocalDas.DahsComputerName + ")", null);
      }
    }

    // Periodically restart the log files.
    private void mRestartLogFileInterval_IntervalExpired ( object sender , EventArgs e )
    {
      // StartLog stops the old file and opens a new one with the "_r" suffix. The alarm delays are
      // logged again so each file holds them.
      StartLog();
      WriteToLog("Restarted log file [C6HM-0058]");
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0142", $"Initial alarm delay for LOCAL DAS = {AlarmInitialDelay_Local} seconds");
      MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0143", $"Initial alarm delay for REMOTE DAS = {AlarmInitialDelay_Remote} seconds");

      StartSyncLog();
      WriteToSyncLog("Restarted Sync Log File [C6HM-0058]");
    }

    /// <summary>
    /// Under the log lock, it stops any active file and reuses the same log object. It opens a new
    /// file named with the local time to the second, the process ID padded to five digits, and "_r"
    /// after a restart. Example: process ID 4321 gives ".04321_r.log". If the logs directory is
    /// missing, no file is started.
    /// </summary>
    private void StartLog ()
    {
      lock ( mMainLogFileLockObject )
      {
        string suffixForFileName = string.Empty;
        if ( mMainLogFile != null )
        {
          if ( mMainLogFile.IsActive )
          {
            mMainLogFile.StopLog();
            suffixForFileName = "_r";
          }
        }

        if ( mMainLogFile == null )
          mMainLogFile = new ZZLogFile();

        if ( System.IO.Directory.Exists(mSelectedLocalDas.CedarLogsDir) )
        {
          string fileName = Path.Combine(mSelectedLocalDas.CedarLogsDir, 
                string.Format("HealthMon {0:yyyy-MM-dd HH.mm.ss}.{1:00000}{2}.log", ZZDateMethods.NowLocal(), Process.GetCurrentProcess().Id, suffixForFileName));

          if ( !mMainLogFile.StartLog(fileName, ZZAppInfo.ApplicationName(), ZZLogFile.LogFileOptions.ShowTimestamp | ZZLogFile.LogFileOptions.ShowMilliseconds | ZZLogFile.LogFileOptions.ShowThreadID) )
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0059", "Cannot create log file.");
        }

        // WriteToLog takes the same lock again. C# locks can be re-entered on the same thread, so
        // this does not deadlock.
        WriteToLog("SiteID=" + SiteID);

        WriteToLog("NOTE: Data changes age for 2 minutes before being processed by sync processes [C6HM-0112]");
        WriteToLog("NOTE: ASH = Affects Site Health [C6HM-0113]");
      }
    }

    /// <summary>
    /// Works like StartLog for the sync log. After a new file is started it writes the SiteID and a
    /// column header whose widths match the text of each sync-log row.
    /// </summary>
    private void StartSyncLog ()
    {
      lock ( mSyncLogFileLockObject )
      {
        string suffixForFileName = string.Empty;
        if ( mSyncLogFile != null )
        {
          if ( mSyncLogFile.IsActive )
          {
            mSyncLogFile.StopLog();
            suffixForFileName = "_r";
          }
        }

        if ( mSyncLogFile == null )
          mSyncLogFile = new ZZLogFile();

        string msg;

        if ( System.IO.Directory.Exists(mSelectedLocalDas.CedarLogsDir) )
        {
          string fileName = Path.Combine(mSelectedLocalDas.CedarLogsDir, 
                string.Format("SyncLog {0:yyyy-MM-dd HH.mm.ss}.{1:00000}{2}.log", ZZDateMethods.NowLocal(), Process.GetCurrentProcess().Id, suffixForFileName));

          if ( !mSyncLogFile.StartLog(fileName, ZZAppInfo.ApplicationName(), ZZLogFile.LogFileOptions.ShowTimestamp | ZZLogFile.LogFileOptions.ShowMilliseconds | ZZLogFile.LogFileOptions.ShowThreadID) )
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0059", "Cannot create log file.");
        }

        WriteToSyncLog("SiteID=" + SiteID);

        // Columns are left-aligned with fixed widths of 23, 5, 36, 40, 12, 7 and 7 characters. The
        // last column takes the rest of the line.
        msg = string.Format("{0, -23}  {1, -5}  {2,-36}  {3,-40} {4,-12}   {5,-7} {6,-7} {7}",
                       "EventTimeStamp", "Stage", "JobID", "StoredProc", "JobTime", "Dur(ms)", "Svrty", "LogEntry");
        WriteToSyncLog(msg);
        WriteToSyncLog("------------------------------------------------------------------------------------------------------------------------------------------------------");
      }
    }

    /// <summary>
    /// Writes one line under the lock. Any exception is swallowed, so logging can never break a
    /// health check or a sync task; Debug.Assert only reports it in debug builds.
    /// </summary>
    internal void WriteToLog ( string msg , bool flushToDisk = false)
    {
      try
      {
        lock ( mMainLogFileLockObject )
        {
          if ( mMainLogFile != null )
            mMainLogFile.WriteToLog(msg, flushToDisk);
        }
      }
      catch
      {
        Debug.Assert(false);
      }
    }

    /// <summary>
    /// Works like the single-line overload, but passes an array of lines to the log file in one
    /// call.
    /// </summary>
    internal void WriteToLog ( string[] msg , bool flushToDisk = false)
    {
      try
      {
        lock ( mMainLogFileLockObject )
        {
          if ( mMainLogFile != null )
            mMainLogFile.WriteToLog(msg, flushToDisk);
        }
      }
      catch
      {
        Debug.Assert(false);
      }
    }

    internal void WriteToSyncLog ( string msg , bool flushToDisk = false)
    {
      try
      {
        lock ( mSyncLogFileLockObject )
        {
          if ( mSyncLogFile != null )
            mSyncLogFile.WriteToLog(msg, flushToDisk);
        }
      }
      catch
      {
        Debug.Assert(false);
      }
    }

    /// <summary>
    /// Fetches the sync-log rows the Realtime database reports as new and writes each row's
    /// ToString text to the sync log. Errors are reported as a message and not thrown.
    /// </summary>
    internal void WriteSyncLogRecords ()
    {
      try
      {
        string desc;

        IList <RealtimeSyncLogRecord> syncLogRecords = mDBILLocal.CedarDBRealtime.GetNewSyncLogRecords(SiteID);
        foreach ( RealtimeSyncLogRecord record in syncLogRecords )
        {
          desc = record.ToString();
          WriteToSyncLog(desc);
        }
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0132", "ERROR writing sync log records.", ex);
      }
    }

    // Masks passwords in a connection string before it is written to a log.
    private static string HidePasswords ( string connStr )
    {
      // Null and empty strings are returned unchanged.
      if ( string.IsNullOrEmpty(connStr) )
        return connStr;
      // Example: "Server=s;Pwd = abc;User=u" becomes "Server=s;Pwd=*****;User=u". $1 keeps the
      // keyword's own case, and the spaces around "=" are dropped.
      return Regex.Replace(connStr, @"(password|pwd)\s*=\s*[^;]*", "$1=*****", RegexOptions.IgnoreCase);
    }

    #endregion Private Methods

    #region Public methods

    public string SiteID
    {
      // Null until the INI settings are loaded. SiteID is also used while the logs are being
      // started.
      get { if ( mSelectedLocalDas != null) return mSelectedLocalDas.SiteID; else return null ; }
    }

    internal ZZSelectedDahs SelectedDahs
    {
      get { return mSelectedLocalDas; }
    }

    internal DBILMain DBIL
    {
      // Both DBIL and DBILLocal return the same local instance.
      get { return mDBILLocal; }
    }

    internal DBILMain DBILLocal
    {
      get { return mDBILLocal; }
      private set { mDBILLocal = value; }
    }

    private DBILMain DBILRemote
    {
      get { return mDBILRemote; }
      set { mDBILRemote = value; }
    }

    #endregion Public Methods

    #region IDisposable Support

    private bool disposedValue = false;

    /// <summary>
    /// Runs its body once, guarded by disposedValue. It stops the two health-check intervals and
    /// disposes the sync alarms, both health states and the local DBIL.
    /// </summary>
    protected virtual void Dispose ( bool disposing )
    {
      if ( !disposedValue )
      {
        if ( disposing )
        {
          if ( mCheckHealthStatusLocalDasInterval != null )
            mCheckHealthStatusLocalDasInterval.MarkAsNotNeeded();

          if ( mCheckHealthStatusRemoteDasInterval != null )
            mCheckHealthStatusRemoteDasInterval.MarkAsNotNeeded();

          SyncFailedAlarmLocal?.Dispose();
          SyncFailedAlarmRemote?.Dispose();
          mLocalDasHealthState?.Dispose();
          mRemoteDasHealthState?.Dispose();

          if ( mDBILLocal != null )
            mDBILLocal?.Dispose();
        }

        disposedValue = true;
      }
    }

    public void Dispose ()
    {
      // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
      Dispose(true);
    }

    #endregion

    #region Health Monitoring

    /// <summary>
    /// Takes the state's lock without waiting, so a check that overlaps a slow earlier one is
    /// skipped. It reads CurrentHealth through the state's DBIL and works out health, Data Recorder
    /// stabilization and backup status. It picks at most one alarm message, writes summary items to
    /// localRealtimeDB and saves the results into the state for the next tick.
    /// </summary>
    private void CheckDasHealthStatus ( CedarDBRealtime localRealtimeDB , string siteID , DasHealthStateData state )
    {
      bool healthOk, readOk, drInStabilizationPeriod, clockDeltaAvailable;
      bool lockTaken = false;
      string s;
      bool drNltActive, drLtActive;
      DateTime startTimeOfRead;
      DateTime remoteServerClock = default(DateTime);

      try
      {
        // If another thread holds the lock, this tick returns at once and leaves the state
        // unchanged.
        Monitor.TryEnter(state.LockObjectForCheckingHealthStatus, ref lockTaken);
        if ( !lockTaken )
          return;

        s = "Local";
        if ( state.IsRemoteDas )
          s = "Remote";
        MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0066", string.Format("Checking {0} DAS health status...", s.ToLower()));

        healthOk = true;
        drInStabilizationPeriod = false;
        drNltActive = false;
        drLtActive = false;
        startTimeOfRead = ZZDateMethods.NowLocal();
        // Stays null when health is fine or when a known reason (stabilization or backup) explains
        // the problem, and a null value clears the health alarm below.
        string healthAlarmMsg = null;
        string healthAlarmLocation = null;

        // Detect the change of date and expire all cached CurrentHealth records.
        bool expireAllCurrentHealthRecords = state.PreviousHealthCheckTime.Date != startTimeOfRead.Date;

        // Filled only for the local DAS. Its presence also decides whether a backup change is
        // logged and whether the backup items are written.
        DbBackupStatusAggregatorData backupStatusAggData = null;

        // Get the value from the previous scan to determine if database write backup status has changed.
        bool dbWriteBackupWasInProgress = state.IsDbBackupInProgress;

        // startTime and endTime bracket the read, so DetermineTimeDelta can compare the remote
        // clock with the local midpoint.
        DateTime startTime = DateTime.Now;

        // Also fills remoteServerClock by reference, which only the remote clock-delta step uses.
        IDictionary<string, RealtimeCurrentHealthBasic> curHealthRecs = state.DBILCurrentHealth.CedarDBRealtime.GetCurrentHealthRecords(siteID, ref remoteServerClock, 5);

        DateTime endTime = DateTime.Now;

        if ( curHealthRecs == null )
        {
          // Example: an unreachable remote database gives null, so readOk is false and
          // DAS.RedundantServerConnOK is written as false.
          readOk = false;
          healthOk = false;
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0067", string.Format("Cannot read {0} CurrentHealth records", s.ToLower()));

          // C6HM-0068: Cannot determine Cedar health of primary DAS '$das$'
          BuildAlarmInfo(state, "C6HM-0068", "Cannot determine Cedar health of primary DAS '$das$'", "Cannot determine Cedar health of secondary DAS '$das$'",
                         out healthAlarmMsg, out healthAlarmLocation);
        }
        else if ( curHealthRecs.Count == 0 )
        {
          // An empty result means nothing is reporting, which raises the "not active" alarm and
          // not the "cannot determine" alarm.
          readOk = false;
          healthOk = false;
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0069", $"Found 0 {s.ToLower()} CurrentHealth records");

          // C6HM-0070: Cedar is not active on primary DAS '$das$'
          BuildAlarmInfo(state, "C6HM-0070", "Cedar is not active on primary DAS '$das$'", "Cedar is not active on secondary DAS '$das$'",
                         out healthAlarmMsg, out healthAlarmLocation);
        }
        else
        {
          readOk = true;
          // On a new calendar day every record is logged; on other ticks only records that changed
          // since the last read are logged.
          WriteCurrentHealthRecordsToLog(s.ToUpper() + ": " + state.DasComputerName, curHealthRecs, expireAllCurrentHealthRecords ? null : state.CurrentHealthRecords);

          foreach ( RealtimeCurrentHealthBasic record in curHealthRecs.Values )
          {
            // Only site-health records count, and DAS.* items are left out. The DAS.* items are
            // the ones this class writes itself, such as DAS.HealthOK.
            if ( record.AffectsSiteHealth && !record.ItemName.StartsWith("DAS") )
            {
              healthOk &= record.IsOk;

              // NLT and LT counts as active only when its record is OK.
              if ( string.Equals(record.ItemName, "DR.Running.NLT", StringComparison.OrdinalIgnoreCase) )
              {
                if ( record.IsOk )
                  drNltActive = true;
              }

              if ( string.Equals(record.ItemName, "DR.Running.LT", StringComparison.OrdinalIgnoreCase) )
              {
                if ( record.IsOk )
                  drLtActive = true;
              }

              if ( string.Equals(record.ItemName, "DR.Running.NLT", StringComparison.OrdinalIgnoreCase) ||
                    string.Equals(record.ItemName, "DR.Running.LT", StringComparison.OrdinalIgnoreCase) )
              {
                // A failing, unexpired DR running record whose value contains "stabilization" (for
                // example "DR start stabilization") marks a stabilization period, which keeps the
                // alarm down.
                if ( !record.IsOk && !record.IsExpired )
                {
                  // Example string "DR stabilization complete: 02:30 remaining" or "DR start stabilization"
                  string val = record.ItemValue;
                  if ( val?.IndexOf("stabilization", StringComparison.OrdinalIgnoreCase) != -1 )
                  {
                    drInStabilizationPeriod = true;
                  }
                }
              }
            }

            if ( state.IsRemoteDas && string.Equals(record.ItemName, "DAS.SqlBackupInProgress", StringComparison.OrdinalIgnoreCase) )
            {
              bool hisBackupInProgress = false;
              DbBackupStateEnum hisBackupState = DbBackupStateEnum.Idle;

              // The remote DAS's own DAS.SqlBackupInProgress item is parsed ignoring case. Only
              // BackupInProgress counts as a backup in progress.
              if ( Enum.TryParse<DbBackupStateEnum>(record.ItemValue, ignoreCase: true, result: out hisBackupState) )
              {
                hisBackupInProgress = (hisBackupState == DbBackupStateEnum.BackupInProgress);
              }
              else
              {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6HM-0128", $"Cannot parse remote backup in status value '{record.ItemValue}'; will assume backup is not in progress");
                hisBackupInProgress = false;
              }

              // Feeds the state's backup timestamp, which IsDbBackupInProgress reads.
              state.UpdateActiveBackupTimestamp(hisBackupInProgress);
            }
          }

          if ( !state.IsRemoteDas )
          {
            // Update any changes in the status of SQL Server Creating Backup state change aggregator
            backupStatusAggData = state.BackupStatusAgg.Update(state.DBILLocal, SiteID, 5);
            // A null result leaves the timestamp untouched. Statuses other than BackupInProgress
            // or Idle also leave it as it was.
            if ( backupStatusAggData != null )
            {
              if ( backupStatusAggData.OverallStatus == DbBackupStateEnum.BackupInProgress )
              {
                // Update timestamp to allow detection of lost local database backup in progress state in code below
                state.UpdateActiveBackupTimestamp(true);
              }
              else if ( backupStatusAggData.OverallStatus == DbBackupStateEnum.Idle )
              {
                state.UpdateActiveBackupTimestamp(false);
              }
            }
          }

          // A problem explained by stabilization or a backup sets no alarm message, so the alarm
          // is cleared below.
          if ( healthOk == false && drInStabilizationPeriod == false && state.IsDbBackupInProgress == false)
          {
            // Example: DR.Running.LT not OK picks the Data Recorder message; both DR items OK but
            // another item failing picks the general message.
            if ( drNltActive == false || drLtActive == false )
              // C6HM-0071: Cedar Data Recorder is not active on primary DAS '$das$'
              BuildAlarmInfo(state, "C6HM-0071", "Cedar Data Recorder is not active on primary DAS '$das$'", "Cedar Data Recorder is not active on secondary DAS '$das$'",
                  out healthAlarmMsg, out healthAlarmLocation);
            else
              // C6HM-0072: Cedar is not healthy on primary DAS '$das$'
              BuildAlarmInfo(state, "C6HM-0072", "Cedar is not healthy on primary DAS '$das$'", "Cedar is not healthy on secondary DAS '$das$'",
                  out healthAlarmMsg, out healthAlarmLocation);
          }
        }

        // If health status has changed, write a log entry
        if ( ( 
                (!state.OverallDasHealth.HasValue ||
                 state.OverallDasHealth.Value != healthOk) ||
              state.IsDRInStabilizationPeriod != drInStabilizationPeriod ||
              ( backupStatusAggData != null && 
                state.IsDbBackupInProgress != dbWriteBackupWasInProgress ) 
              ) ||
               expireAllCurrentHealthRecords )
        {
          // Logged only on a change: the first check (no health stored yet), a health or
          // stabilization flip, a backup-state change seen with aggregator data, or a new day.
          if ( healthOk )
          {
            if ( state.IsRemoteDas )
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0073", "** Remote DAS health ok **");
            else
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0074", "== Local DAS health ok ==");
          }
          else if (drInStabilizationPeriod )
          {
            if ( state.IsRemoteDas )
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0075", "** Remote DAS health not ok, DR in stabilization period ****");
            else
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0076", "== Local DAS health not ok, DR in stabilization period ====");
          }
          else if ( state.IsDbBackupInProgress )
          {
            if ( state.IsRemoteDas )
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0125", "** Remote DAS health not ok, database backup in progress ****");
            else
              MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0126", "== Local DAS health not ok, database backup in progress ====");
          }
          else
          {
            if ( state.IsRemoteDas )
              MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6HM-0077", "** Remote DAS health NOT OK ****");
            else
              MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6HM-0078", "== Local DAS health NOT OK ====");
          }
        }

        // Create or remove alarm indicating health fault
        if ( string.IsNullOrEmpty(healthAlarmMsg) )
        {
          // A clear passes location "C6HM-0127" and no message.
          state.HealthAlarm.Update(false, "C6HM-0127", null);
        }
        else
        {
          state.HealthAlarm.Update(true, healthAlarmLocation , healthAlarmMsg);
        }

        // Check redundant DAS server clock delta
        int? secondaryClockDelta = null;
        // Only remote reads carry a meaningful server clock.
        if ( state.IsRemoteDas )
          ProcessRemoteServerClockDelta(state, startTime, endTime, remoteServerClock, ref secondaryClockDelta);

        // The delta is stored and written on a new day, the first time a delta is known, or when
        // it moved at least 50 ms. Example: stored 120 and new 160 is skipped; new 175 is written
        // and stored.
        clockDeltaAvailable = (expireAllCurrentHealthRecords == true) ||
                ( (secondaryClockDelta != null) && ( state.ClockDelta == null ||
                          Math.Abs(state.ClockDelta.Value - secondaryClockDelta.Value) >= 50 ) );

        // DAS.HealthOK and the backup items get timeout 80. DAS.RedundantServerConnOK gets 70. The
        // static items and the clock delta get none.
        int hrTimeout = 80;

        StringBuilder xmlData = new StringBuilder(100);
        XmlWriterSettings settings = new XmlWriterSettings() { ConformanceLevel = ConformanceLevel.Fragment };
        XmlWriter xmlRecord = XmlWriter.Create(xmlData, settings);

        // The local check writes DAS.HealthOK; the remote check writes DAS.RedundantServerConnOK
        // and the clock delta instead.
        if ( !state.IsRemoteDas )
        {
          ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.HealthOK", false, healthOk, null, hrTimeout);
        }

        if ( !state.IsRemoteDas )
        {
          if ( backupStatusAggData != null )
          {
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupInProgress", false, null, backupStatusAggData.OverallStatus.ToString(), hrTimeout);
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupState.Alarms", false, null, backupStatusAggData.BackupStatusAlarmDb.BackupStateDescription, hrTimeout);
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupState.Config", false, null, backupStatusAggData.BackupStatusConfigDb.BackupStateDescription, hrTimeout);
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupState.Data", false, null, backupStatusAggData.BackupStatusDataDb.BackupStateDescription, hrTimeout);
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupState.DataST", false, null, backupStatusAggData.BackupStatusDataSTDb.BackupStateDescription, hrTimeout);
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SqlBackupState.Realtime", false, null, backupStatusAggData.BackupStatusRealtimeDb.BackupStateDescription, hrTimeout);
          }
        }

        if ( state.IsRemoteDas && clockDeltaAvailable )
        {
          if ( secondaryClockDelta != null )
          {
            ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.SecondaryClockDelta", false, null, secondaryClockDelta.Value.ToString());
          }
        }
        if ( state.IsRemoteDas )
        {
          // readOk is false only when the remote read returned null or no records.
          ZZCurrentHealthXmlMethods.WriteOneItem(xmlRecord, "DAS.RedundantServerConnOK", false, readOk, null, hrTimeout - 10);
        }
        xmlRecord.Close();

        string xmlValues = xmlData.ToString();
        // The database update is skipped when no item was written.
        if ( !string.IsNullOrEmpty(xmlValues) )
          localRealtimeDB.UpdateCurrentHealthMultiple(siteID, xmlValues);

        // Saved after the writes, so the next tick compares against this scan's health,
        // stabilization, records and clock delta.
        state.OverallDasHealth = healthOk;
        state.IsDRInStabilizationPeriod = drInStabilizationPeriod;
        if (backupStatusAggData != null)
          state.BackupStatusAggData = backupStatusAggData;
        state.PreviousHealthCheckTime = DateTime.Now;
        state.CurrentHealthRecords = curHealthRecs;
        if ( clockDeltaAvailable )
          state.ClockDelta = secondaryClockDelta;

        // We might need to restore some static CurrentHealth records on the local DAS.
        if ( expireAllCurrentHealthRecords )
        {
          // Rewrites the DAS.Role and DAS.Sync* items on each new day.
          WriteStaticCurrentHealthRecords();
        }
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0060", "Cannot check local DAS health status", ex);
      }
      finally
      {
        // Released only if this call took the lock.
        if ( lockTaken )
          Monitor.Exit(state.LockObjectForCheckingHealthStatus);
      }
    }

    /// <summary>
    /// Chooses the secondary text when the state's DAS is Secondary, otherwise the primary text. It
    /// fills in the $das$ and $otherdas$ placeholders, and the message ID becomes the alarm
    /// location.
    /// </summary>
    private void BuildAlarmInfo ( DasHealthStateData state, string location, string primaryDasMsg, string secondaryDasMsg, out string alarmMsg, out string alarmLocation )
    {
      alarmMsg = primaryDasMsg;
      if ( state.DasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        alarmMsg = secondaryDasMsg;
      alarmMsg = alarmMsg?.Replace("$das$", state.DasComputerName);
      alarmMsg = alarmMsg?.Replace("$otherdas$", state.OtherDasComputerName);

      alarmLocation = location;
    }

    /// <summary>
    /// Returns false when no delta could be computed or the read took more than 5000 ms. Otherwise
    /// it stores a secondary-minus-primary delta, raises or clears the clock alarm, and logs the
    /// delta when it changed.
    /// </summary>
    private bool ProcessRemoteServerClockDelta ( DasHealthStateData state, DateTime startOfRead , DateTime endOfRead , DateTime remoteServerClock, ref int? secondaryClockDiff )
    {
      Debug.Assert(state.IsRemoteDas, "C6HM-0061");
      int? remoteReadDuration, timeDiffMsec;

      // We don't know the duration and the number of milliseconds difference until the query is completed.

      DetermineTimeDelta(startOfRead, endOfRead, remoteServerClock, out remoteReadDuration, out timeDiffMsec);
      if ( timeDiffMsec == null )
        return false;

      // If the remote read takes too long, it indicates that the remote database is busy and there's probably a network delay.
      // In this case, don't change the current value of the clock delta.

      if ( remoteReadDuration != null && remoteReadDuration.Value > 5000 )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6HM-0062", $"Call to get remote server clock took {remoteReadDuration.Value} msec; will not calculate remote server clock delta");
        return false;
      }

      if ( timeDiffMsec != null)
      {
        if ( state.DasRole == ZZIniFileWrapper.RedundantDasRoleOptions.Secondary )
        {
          // The delta is always expressed as secondary minus primary. When the remote DAS is the
          // secondary, the local computer is the primary, so the sign of local minus remote is
          // flipped.
          secondaryClockDiff = -timeDiffMsec;
        }
        else
        {
          secondaryClockDiff = timeDiffMsec;
        }

        int clockDiffAbs = Math.Abs(secondaryClockDiff.Value);

        // Above 35000 ms the persistent alarm is written again each tick, and the value at
        // creation is updated. The text gives whole seconds by integer division, so 40500 ms shows
        // as 40.
        if ( clockDiffAbs > 35000 )
        {
          string alarmDesc = string.Format("Clock difference between '$das$' and '$otherdas$' is {0} seconds; Server clocks need to be synchronized", secondaryClockDiff.Value / 1000).Replace("$das$", state.DasComputerName).Replace("$otherdas$", state.OtherDasComputerName);
          state.ClockDeltaAtTimeOfAlarmCreation = secondaryClockDiff.Value;

          ZZAlarmHelpers.WritePersistentAlarm(DBIL, SiteID, ref state.ClockDeltaAlarm, 0, "DAS", AlarmSeverityEnum.High, alarmDesc, "C6HM-0063");
        }
        else if ( state.ClockDeltaAlarm != null && 
                  clockDiffAbs <= 35000 &&
                  ( clockDiffAbs < state.ClockDeltaAtTimeOfAlarmCreation * 0.9 || 
                    Math.Abs((state.ClockDeltaAlarm.ActiveDate - System.DateTime.Now).TotalMinutes) >= 120 ) )
        {
          ZZAlarmHelpers.DeactivateAlarm(DBIL, ref state.ClockDeltaAlarm);
          state.ClockDeltaAtTimeOfAlarmCreation = null;
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0114", $"Clock delta = {secondaryClockDiff.Value} ms");
        }

        // Also logs during minutes 0 to 3 of every hour, so the log shows the delta at least
        // hourly even when it stays steady.
        if ( state.ClockDelta == null ||
             Math.Abs(state.ClockDelta.Value - secondaryClockDiff.Value) >= 50 ||
             startOfRead.Minute <= 3)
        {
          MessageRaising.RaiseMessage(SeverityLevel.ExtraTrace, "C6HM-0064", $"Clock delta = {secondaryClockDiff.Value} ms");
        }
      }

      return true;
    }

    /// <summary>
    /// Compares the remote clock with the local midpoint of the read, on the view that the remote
    /// clock was read about halfway through. Example: the local read spans 200 ms, so the midpoint
    /// is start plus 100 ms. If the remote clock shows start plus 50 ms, the result is 50, meaning
    /// local minus remote. Both outputs stay null for MinValue inputs or values outside the int
    /// range.
    /// </summary>
    private void DetermineTimeDelta ( DateTime localStartOfRead , DateTime localEndOfRead , DateTime remoteServerClock, out int? durationOfRead, out int? timeDiffMsec )
    {
      durationOfRead = null;
      timeDiffMsec = null;

      if ( localStartOfRead == DateTime.MinValue || localEndOfRead == DateTime.MinValue || remoteServerClock == DateTime.MinValue )
        return;

      double readDurationMsec = localEndOfRead.Subtract(localStartOfRead).TotalMilliseconds;
      if ( Math.Abs(readDurationMsec) >= int.MaxValue )
        return;
      durationOfRead = (int)readDurationMsec;

      DateTime localMidPoint = localStartOfRead.AddMilliseconds((readDurationMsec / 2));

      double clockDiffMsec = localMidPoint.Subtract(remoteServerClock).TotalMilliseconds;
      if ( Math.Abs(clockDiffMsec) >= int.MaxValue )
        return;

      timeDiffMsec = (int)clockDiffMsec;
    }

    /// <summary>
    /// Logs records with ASH, Ok and Exp columns. With oldRecords given, only changed records are
    /// logged, each prefixed "*". The title bar is padded with dashes to at least 55 characters
    /// (the 45-character header plus 10). The closing line is as long as the title and flushes the
    /// log.
    /// </summary>
    private void WriteCurrentHealthRecordsToLog ( string dasDescription , IDictionary <string, RealtimeCurrentHealthBasic> records , IDictionary<string, RealtimeCurrentHealthBasic> oldRecords = null)
    {
      try
      {
        IList<RealtimeCurrentHealthBasic> recordsToPrint;
        string prefix = "";
        // Null or empty input writes nothing.
        if ( records == null || records.Count == 0 )
          return;

        if ( oldRecords == null )
          recordsToPrint = records.Values.ToList();
        else
        {
          recordsToPrint = FindChangedCurrentHealthRecords(records, oldRecords);
          prefix = "*";
        }

        // No changes means no block at all, which keeps the log short on quiet ticks.
        if ( recordsToPrint == null || recordsToPrint.Count == 0 )
          return;

        string headerLine = string.Format("{0,-28} {1,-3} {2,-2} {3,-3} {4}", "Name", "ASH", "Ok", "Exp", "Value");
        string data = "-- " + dasDescription + " --";
        data += new string('-', Math.Max(0, headerLine.Length + 10 - data.Length));
        WriteToLog(data);
        WriteToLog(headerLine);

        foreach ( RealtimeCurrentHealthBasic record in recordsToPrint )
        {
          WriteToLog(string.Format("{0,-28} {1,-3} {2,-2} {3,-3} {4}", prefix + record.ItemName , record.AffectsSiteHealth ? "yes" : "" , record.IsOk ? "1" : "0" , record.IsExpired ? "1" : "0" , record.ItemValue));
        }
        WriteToLog(new string('-', data.Length), true);
      }
      catch ( Exception ex )
      {
        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6HM-0065", "Cannot write records to log", ex.Message);
      }
    }

    /// <summary>
    /// Compares records that share a key with RealtimeCurrentHealthBasic.Equals and returns those
    /// that differ. A key present in only one of the dictionaries is not added.
    /// </summary>
    internal IList<RealtimeCurrentHealthBasic> FindChangedCurrentHealthRecords ( IDictionary<string , RealtimeCurrentHealthBasic> records , IDictionary<string , RealtimeCurrentHealthBasic> oldRecords )
    {
      IList <RealtimeCurrentHealthBasic> result = new List<RealtimeCurrentHealthBasic>();

      foreach ( KeyValuePair<string, RealtimeCurrentHealthBasic> pair in records )
      {
        if ( oldRecords.TryGetValue(pair.Key, out RealtimeCurrentHealthBasic oldRecord) )
        {
          if ( !pair.Value.Equals(oldRecord) )
            result.Add(pair.Value);
        }
      }

      return result;
    }

    /// <summary>
    /// Writes the item only when the text changed, comparing while ignoring case. Two null
    /// descriptions count as equal.
    /// </summary>
    private void WriteBackupStatusIfChanged ( string newDesc , string previousDesc , XmlWriter writer , string itemName , int timeout)
    {
      if ( string.Compare(newDesc, previousDesc, true) != 0)
        ZZCurrentHealthXmlMethods.WriteOneItem(writer, itemName, false, null, newDesc, timeout);
    }

    #endregion Health Monitoring

  }
}
