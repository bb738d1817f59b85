/****************************************************************************
*
* File: HMConstants.cs
* Desc: Health Monitor constants. The purpose of this file is to
*       define all the common constants that can be overriden
*       by the product-speicifc constants file.
*
******************************************************************************/

internal static class HMConstants
{
    #region Interface

    // Sync failure App ALarms Constants

    public const int cSyncFailure_AlarmInitialDelay    = 15 * 60;       // 15 min initial alarm delay
    public const int cSyncFailure_AlarmResetInterval   = 60 * 60;       //  1 hour  alarm reset interval

    // Health fault App Alarms Constants
    public const string cstrUserDBLookupItem_HM_HealthFault_AlarmInitialDelay_Local  = "HM:HealthFault:AlarmInitialDelay:Local";  // DB: UserInfo
    public const string cstrUserDBLookupItem_HM_HealthFault_AlarmInitialDelay_Remote = "HM:HealthFault:AlarmInitialDelay:Remote"; // DB: UserInfo
    /// <summary>
    /// Both delays are in seconds, like the other interval constants; the DB lookup item above is a
    /// per-installation replacement for this value. The health check frequency and offset add to
    /// it, so the alarm comes later than this alone.
    /// </summary>
    public const int    cHealthFault_AlarmInitialDelay_Local  = 20 * 60;  // 20 min + check health freq/offset = 21 min
    /// <summary>
    /// The remote delay is twice the local one (2400 s vs 1200 s), so a remote fault must last
    /// longer before it raises an alarm.
    /// </summary>
    public const int    cHealthFault_AlarmInitialDelay_Remote = 40 * 60;  // 40 min + check health freq/offset = 41 min
    public const int    cHealthFault_AlarmResetInterval       =  4 * 60 * 60;  //  4 hour  alarm reset interval
    
    // General error messages used in LogFile
    public  const string cErrMsg_AssumeStandalone           = "Will assume local DAS is a standalone, non-redundant DAS.";
    
    // Error messages used for App Alarms
    public  const string cAlarmMsg_HMInitializationFault    = "Health Monitor cannot start correctly. See Health Monitor log file.";
    public  const string cAlarmMsg_HMConfigurationFault     = "Redundant DAS configuration is incorrect. See Health Monitor log file.";
    public  const string cAlarmMsg_SyncDisabledFault        = "Redundant database synchronization is disabled. See Health Monitor log file.";
    public  const string cAlarmMsg_SyncFailed               = "Redundant database synchronization failed on '$das$'. See Health Monitor log file.";

    // App Health Strings
    public  const string cLogFileErrorFlag                    = " **********";

    public  const int    cCheckHealthStatusLocalDasFrequency  = 15;  // seconds
    /// <summary>
    /// The offset has to exceed the DB access timeouts so that a slow query from one check has
    /// ended before the next one starts.
    /// </summary>
    public  const int    cCheckHealthStatusLocalDasOffset     = 10;  // seconds (MUST gt DBIL timeouts)

    public  const int    cCheckHealthStatusRemoteDasFrequency = 60;  // seconds
    /// <summary>
    /// This is set one second apart from the local offset (11 vs 10), so local and remote checks do
    /// not start in the same second.
    /// </summary>
    public  const int    cCheckHealthStatusRemoteDasOffset    = 11;  // seconds (MUST gt DBIL timeouts)

    /// <summary>
    /// At 80 seconds this covers more than five 15-second local check cycles.
    /// </summary>
    public  const int    cLocalCurrentHealthRecordTimeout     = 80;  // seconds

    public  const int    cLaunchCompareMergeOpsFrequency      = 60;  // seconds
    public  const int    cLaunchCompareMergeOpsOffset         = 20;  // seconds

    public  const int    cCommandTimeout_DBSyncCompareOps     = 30 * 60; // seconds = 30 minutes
    public  const int    cCommandTimeout_DBSyncMergeOps       = 30 * 60; // seconds = 30 minutes

    public  const int    cConnectTimeout                      = 5;     // time in seconds to wait for connection to DB

    // Remote Server Clock Constants

    public const int cMaxCallTimeToReadRemoteServerClock = 5000;   // max time to be spent calling the remote server (a bad connection may hold up other server calls while waiting for delayed response)
    /// <summary>
    /// This limit is in milliseconds while the alarm text reports seconds, so 35000 ms appears as
    /// 35 seconds.
    /// </summary>
    public const int cMaxClockDeltaWithoutAlarm          = 35000;  // in milliseconds: Max tolerable Server Clock delta

    public const int cClockDeltaDeadband                 = 50;     // in milliseconds

    /// <summary>
    /// Clearing at 90% gives hysteresis: with the 35000 ms limit, the alarm clears only below 31500
    /// ms, so a delta near the limit does not toggle it.
    /// </summary>
    public const double cClockDeltaDeactivationThreshold1  = 0.9;  // i.e., clear the alarm if delta drops below 90% of the triger threshold
    /// <summary>
    /// This value is in seconds, unlike the millisecond clock limits above it.
    /// </summary>
    public const double cClockDeltaDeactivationThreshold2  = 120.0; // (in seconds) i.e., clear the alarm if the delta between this DAS elapsed time since last DB health update must be < 120 seconds (2 minutes)

    public  const double cPostSqlBackupDelay = 9.5;  // Post SQL Server backup wait of 9.5 seconds

    // Health Monitor App Alarms Messages
    // Cedar instance running on what DAS
    public  const string cAlarmMsg_CannotReadHealthRecordsPrimaryDas       = "Cannot determine Cedar health of primary DAS '$das$'";
    public  const string cAlarmMsg_CannotReadHealthRecordsSecondaryDas     = "Cannot determine Cedar health of secondary DAS '$das$'";
    public  const string cAlarmMsg_NoHealthRecordsPrimaryDas               = "Cedar is not active on primary DAS '$das$'";
    public  const string cAlarmMsg_NoHealthRecordsSecondaryDas             = "Cedar is not active on secondary DAS '$das$'";
    public  const string cAlarmMsg_DRNotActivePrimaryDas                   = "Cedar Data Recorder is not active on primary DAS '$das$'";
    public  const string cAlarmMsg_DRNotActiveSecondaryDas                 = "Cedar Data Recorder is not active on secondary DAS '$das$'";
    public  const string cAlarmMsg_NotHealthyPrimaryDas                    = "Cedar is not healthy on primary DAS '$das$'";
    public  const string cAlarmMsg_NotHealthySecondaryDas                  = "Cedar is not healthy on secondary DAS '$das$'";
    /// <summary>
    /// '$das$' and '$otherdas$' are token replacements, and {0} is a format placeholder, so this
    /// text must go through string formatting as well as token replacement.
    /// </summary>
    public  const string cAlarmMsg_ClockDeltaTooLarge                      = "Clock difference between '$das$' and '$otherdas$' is {0} seconds; Server clocks need to be synchronized";

    #endregion
}
