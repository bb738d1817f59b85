using Lantarel.C6.DBIL.F40;
using Lantarel.C6.Messages;

namespace Lantarel.C6.HealthMonitor.Engine
{
    /// <summary> Contains fields/properties to store information about a DAS instance for health checking purposes.</summary>
    internal class DasHealthStateData : System.IDisposable
    {
        // //
        internal DasHealthStateData(string siteID, ZZIniFileWrapper.RedundantDasRoleOptions dasRole, bool isRemoteDas, int alarmInitialDelay,
            string dasComputerName, string otherDasComputerName, DBILMain dbilLocal, DBILMain dbilCurrentHealth)
        {
            DasRole = dasRole;
            IsRemoteDas = isRemoteDas;  // fixed
            DasComputerName = dasComputerName;  // fixed
            OtherDasComputerName = otherDasComputerName;  // fixed
            DBILLocal = dbilLocal;  // fixed
            DBILCurrentHealth = dbilCurrentHealth;  // fixed
            // Only the local DAS polls backup status; BackupStatusAgg stays null for the remote
            // DAS, so callers must check it before use.
            if (!isRemoteDas)
                BackupStatusAgg = new DbBackupStatusAggregator();

            var alarmMsg = "Local DAS Health Alarm";
            if (isRemoteDas)
            {
                alarmMsg = "Remote DAS Health Alarm";
            }
            // 14400 seconds is the reset interval: an unchanged alarm record is replaced at most
            // every 4 hours, and also at the first call on a new day.
            HealthAlarm = new HMDelayedAlarm(alarmMsg, DBILLocal, siteID, alarmInitialDelay,
                14400, "DAS", AlarmSeverityEnum.Information, "");
        }

        /// <summary>Lock object used while checking the health status of this DAS.</summary>
        internal readonly object LockObjectForCheckingHealthStatus = new object();

        // (remote DAS only) -- in msec
        private long? mRemoteDasTimeDeltaMsec = null;
        private long? RemoteDasTimeDeltaMsec
        {
            get
            {
                // Reads always give null and writes are ignored for the local DAS, so the delta is
                // kept only for the remote one.
                if (IsRemoteDas)
                    return mRemoteDasTimeDeltaMsec;
                return null;
            }
            set
            {
                if (IsRemoteDas)
                    mRemoteDasTimeDeltaMsec = value;
            }
        }

        //
        internal System.DateTime PreviousHealthCheckTime = System.DateTime.MinValue;

        /// <summary>Indicates whether this DAS is a Primary DAS, Standby DAS or is not configured for redundancy.</summary>
        internal readonly ZZIniFileWrapper.RedundantDasRoleOptions DasRole;
        

        /// <summary>True if the the DAS instance is the other DAS (instance) running on this computer, false if it 
        /// is the same DAS (instance) running on the other failover node computer.</summary>
        internal readonly bool IsRemoteDas;

        /// <summary>The computer name of the local DAS computer.</summary>
        internal readonly string DasComputerName;

        /// <summary>The computer name of the other DAS computer.</summary>
        internal readonly string OtherDasComputerName;


        /// <summary>The overall health of the DAS instance.</summary>
        internal bool? OverallDasHealth = null;

        /// <summary>The time delta between the database server and DAS in seconds.  If the DAS time is ahead of the DB server,
        /// then the value is positive.</summary>
        internal int? ClockDelta = null;

        /// <summary>The actual (delay) alarm record (if any) associated with clock deltas how out of sync the DAS and DB servers' clocks are.</summary>
        internal Alarm ClockDeltaAlarm = null;

        /// <summary>Internal information; clock delta value when the ClockDelta alarm is triggered.</summary>
        internal int? ClockDeltaAtTimeOfAlarmCreation = null;

        /// <summary> Contains all the current health records associated with a particular DAS.  Key is the HM 'health' field value and 
        /// the Value is the record itself.</summary>
        internal System.Collections.Generic.IDictionary<string, RealtimeCurrentHealthBasic> CurrentHealthRecords = null;


        /// <summary>Used to track and determine when the remote DAS should be considered in StandBy mode.</summary>
        internal bool IsDRInStabilizationPeriod = false;


        /// <summary>The actual (delay) alarm record (if any) associated with unhealthy DAS states.</summary>
        internal HMDelayedAlarm HealthAlarm = null;




        /// <summary>The DBIL connection for the local DAS.</summary>
        internal readonly Lantarel.C6.DBIL.F40.DBILMain DBILLocal;

        /// <summary>The DBIL connection for the current Health (RealtimeDB).</summary>
        internal readonly Lantarel.C6.DBIL.F40.DBILMain DBILCurrentHealth;

        /// <summary>Database backup status for this DAS; internally keep track of the different status for each backuped up database.</summary>
        internal DbBackupStatusAggregatorData BackupStatusAggData = new DbBackupStatusAggregatorData();

        /// <summary> DB backup status aggregator; used to see if a DB backup is in progress.</summary>
        internal readonly DbBackupStatusAggregator BackupStatusAgg;

        //
        private long InactiveBackupUpdateCounter = 0;

        /// <summary>Tracks the starting timestamp of a DB backup in progress.</summary>
        internal System.DateTime ActiveBackupTimestamp { get; private set; }

        //
        internal void UpdateActiveBackupTimestamp(bool backupInProgress)
        {
            // Seeing a backup sets the timestamp and restarts the miss count; every update without
            // a backup adds one to the count.
            if (backupInProgress)
            {
                ActiveBackupTimestamp = System.DateTime.Now;
                InactiveBackupUpdateCounter = 0;
            }
            else
            {
                InactiveBackupUpdateCounter++;
            }
        }

        /// <summary>Indicates whether a database backup is currently in progress .</summary>
        internal bool IsDbBackupInProgress
        {
            // True within 9.5 minutes of the last seen backup, until 10 updates in a row have not
            // seen one.
            get { return (System.Math.Abs(ActiveBackupTimestamp.Subtract(System.DateTime.Now).TotalMinutes) <= 9.50) && (InactiveBackupUpdateCounter < 9.50); }
        }

        /// <summary>Alarm created if a database backup is in progress.</summary>
        internal Alarm BackupInProgressInfoAlarm = null;

        #region "Dispose"

        private bool disposedValue = false; // To detect redundant calls

        // IDisposable
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    HealthAlarm?.Dispose();
                    // Both tests check the same field, so this is a single null check.
                    if (ClockDeltaAlarm != null && ClockDeltaAlarm != null)
                        ZZAlarmHelpers.DeactivateAlarm(this.DBILLocal, ref ClockDeltaAlarm);
                }
            }
            // Set outside the disposing branch, so later calls do nothing whichever way the first
            // one came in.
            this.disposedValue = true;
        }

        //
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion
    }

    /// <summary>Determines whether a database backup is in progress by checking each database in turn.</summary>
    public class DbBackupStatusAggregator
    {

        /// <summary>
        /// Used with TryEnter, so a call made while another update is running returns null at once
        /// instead of waiting.
        /// </summary>
        private readonly object mLockObject_ForUpdate = new object();  // make sure thread access exclusive to the remaining code of this method (one thread at a time)


        public DbBackupStatusAggregatorData Update(DBILMain dbil, string siteID, int connectTimeout)
        {
            //
            bool foundBackupInProgress = false;
            bool foundBackupNotInProgress = false;
            bool foundAnyBackupNotInProgress = false;
            bool foundError = false;
            bool permissionOk = false;
            string dbName = "";

            // one at a time
            if (System.Threading.Monitor.TryEnter(mLockObject_ForUpdate))
            {
                try
                {

                    // check each database (in specific order) until we get enough information to know whether a backup is in progress or not;
                    // as soon as we get enough information, exit the method; this prevents the timestamps from the remaining databases from 
                    // updating -- this allows the HM to check whether a backup is in progress (if any of the database timestamps stop updating);
                    // the reason for this algorithm is that the databases are sometimes permanently locked when a backup completes

                    DbBackupStatusAggregatorData retVal = new DbBackupStatusAggregatorData();

                    // shared tables database
                    dbName = "DataSTDB";
                    // retVal is new, so previousStatus is always a fresh default status, not the
                    // result of an earlier call.
                    DbBackupStatusSingle previousStatus = retVal.BackupStatusDataSTDb;
                    DbBackupStatusSingle status = dbil.CedarDBDataShortTerm.GetDBBackupStatus(siteID, connectTimeout);
                    EvaluateStatus(dbName, previousStatus, status, ref foundBackupInProgress, ref foundBackupNotInProgress, ref foundError, ref permissionOk);
                    retVal.BackupStatusDataSTDb = status;

                    // stop as soon as the status is meaningful
                    if (foundError || foundBackupInProgress || (foundBackupNotInProgress && permissionOk))
                    {
                        // The overall status copies this database's state, so an error state here
                        // becomes the overall value.
                        retVal.SetOverallStatus(retVal.BackupStatusDataSTDb.BackupState);
                        retVal.BackupStatusRealtimeDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusDataDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusAlarmDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusConfigDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        return retVal;
                    }

                    //
                    foundAnyBackupNotInProgress = foundAnyBackupNotInProgress || foundBackupNotInProgress;  // don't want to remove any accumulated foundBackupNotInProgress value

                    // Reaching here means the only result so far is not in progress with
                    // permission unconfirmed; the assert records that.
                    System.Diagnostics.Debug.Assert(!foundError && !foundBackupInProgress && foundBackupNotInProgress && !permissionOk, "C6DBIL-0132");


                    // realtime database
                    dbName = "RealtimeDB";
                    previousStatus = retVal.BackupStatusRealtimeDb;
                    status = dbil.CedarDBRealtime.GetDBBackupStatus(siteID, connectTimeout);
                    EvaluateStatus(dbName, previousStatus, status, ref foundBackupInProgress, ref foundBackupNotInProgress, ref foundError, ref permissionOk);
                    retVal.BackupStatusRealtimeDb = status;

                    // stop as soon as the status is meaningful
                    if (foundError || foundBackupInProgress || (foundBackupNotInProgress && permissionOk))
                    {
                        retVal.SetOverallStatus(retVal.BackupStatusRealtimeDb.BackupState);
                        retVal.BackupStatusDataDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusAlarmDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusConfigDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        return retVal;
                    }

                    //
                    foundAnyBackupNotInProgress = foundAnyBackupNotInProgress || foundBackupNotInProgress;  // don't want to remove any accumulated foundBackupNotInProgress value


                    // data database
                    dbName = "DataDB";
                    previousStatus = retVal.BackupStatusDataDb;
                    status = dbil.CedarDBData.GetDBBackupStatus(siteID, connectTimeout);
                    EvaluateStatus(dbName, previousStatus, status, ref foundBackupInProgress, ref foundBackupNotInProgress, ref foundError, ref permissionOk);
                    retVal.BackupStatusDataDb = status;

                    // stop as soon as the status is meaningful
                    if (foundError || foundBackupInProgress || (foundBackupNotInProgress && permissionOk))
                    {
                        retVal.SetOverallStatus(retVal.BackupStatusDataDb.BackupState);
                        retVal.BackupStatusAlarmDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        retVal.BackupStatusConfigDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        return retVal;
                    }

                    //
                    foundAnyBackupNotInProgress = foundAnyBackupNotInProgress || foundBackupNotInProgress;  // don't want to remove any accumulated foundBackupNotInProgress value


                    // alarm database
                    dbName = "AlarmsDB";
                    previousStatus = retVal.BackupStatusAlarmDb;
                    status = dbil.CedarDBAlarms.GetDBBackupStatus(siteID, connectTimeout);
                    EvaluateStatus(dbName, previousStatus, status, ref foundBackupInProgress, ref foundBackupNotInProgress, ref foundError, ref permissionOk);
                    retVal.BackupStatusAlarmDb = status;

                    // stop as soon as the status is meaningful
                    if (foundError || foundBackupInProgress || (foundBackupNotInProgress && permissionOk))
                    {
                        retVal.SetOverallStatus(retVal.BackupStatusAlarmDb.BackupState);
                        retVal.BackupStatusConfigDb.SetBackupState(DbBackupStateEnum.Undetermined, null);
                        return retVal;
                    }

                    //
                    foundAnyBackupNotInProgress = foundAnyBackupNotInProgress || foundBackupNotInProgress;  // don't want to remove any accumulated foundBackupNotInProgress value


                    // config database
                    dbName = "ConfigDB";
                    previousStatus = retVal.BackupStatusConfigDb;
                    status = dbil.CedarDBConfig.GetDBBackupStatus(siteID, connectTimeout);
                    EvaluateStatus(dbName, previousStatus, status, ref foundBackupInProgress, ref foundBackupNotInProgress, ref foundError, ref permissionOk);
                    retVal.BackupStatusConfigDb = status;

                    // stop as soon as the status is meaningful
                    if (foundError || foundBackupInProgress || (foundBackupNotInProgress && permissionOk))
                    {
                        retVal.SetOverallStatus(retVal.BackupStatusConfigDb.BackupState);
                        return retVal;
                    }

                    //
                    foundAnyBackupNotInProgress = foundAnyBackupNotInProgress || foundBackupNotInProgress;  // don't want to remove any accumulated foundBackupNotInProgress value

                    // All five databases showed no backup, but none with confirmed permission;
                    // this still counts as not in progress.
                    if (foundAnyBackupNotInProgress)
                    {
                        retVal.SetOverallStatus(DbBackupStateEnum.NotInProgress);
                        return retVal;
                    }

                    // Reached only if no database could be checked at all; null here means the
                    // status could not be determined.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0133", "Cannot determine overall database backup status");
                    return null;

                }
                catch (System.Exception ex)
                {
                    // dbName names the database that was being queried when the exception was
                    // thrown.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6DBIL-0134", string.Format("Cannot determine '{0}' database backup status", dbName), ex);

                    return null;
                }
                finally
                {
                    System.Threading.Monitor.Exit(mLockObject_ForUpdate);
                }
            }
            else
            {
                // Returns null when another thread holds the lock, the same as a failure, so
                // callers cannot tell the two apart.
                return null;
            }
        }


        //
        private void EvaluateStatus(string databaseDesc,
                                    DbBackupStatusSingle previousStatus, DbBackupStatusSingle status,
                                    ref bool foundBackupInProgress, ref bool foundBackupNotInProgress, ref bool foundError, ref bool permissionOk)
        {

            if (status.BackupState == DbBackupStateEnum.InProgress)
            {
                foundBackupInProgress = true;
                foundBackupNotInProgress = false;
                foundError = false;
                // A null PermissionOk counts as false, so an unknown permission never ends the
                // loop on its own.
                permissionOk = status.PermissionOk.GetValueOrDefault();
            }
            else if (status.BackupState == DbBackupStateEnum.NotInProgress)
            {
                foundBackupInProgress = false;
                foundBackupNotInProgress = true;
                foundError = false;
                permissionOk = status.PermissionOk.GetValueOrDefault();
            }
            else
            {
                // Any state other than InProgress or NotInProgress is an error; permissionOk keeps
                // its previous value.
                foundBackupInProgress = false;
                foundBackupNotInProgress = false;
                foundError = true;
            }
        }
    }

    /// <summary>Overall and per-database backup status.</summary>
    public class DbBackupStatusAggregatorData
    {
        /// <summary>The single overall status used for published purposes.</summary>
        public DbBackupStateEnum OverallStatus { get; private set; }

        /// <summary>Time the overall status was last set.</summary>
        public System.DateTime OverallStatusLastUpdateTime { get; private set; }

        /// <summary>Time a database backup was last found to be in progress.</summary>
        public System.DateTime LastTimeWhenBackupInProgressFound { get; private set; }

        internal void SetOverallStatus(DbBackupStateEnum newValue)
        {
            OverallStatus = newValue;

            OverallStatusLastUpdateTime = System.DateTime.Now;
            // LastTimeWhenBackupInProgressFound only moves forward on InProgress, so it keeps the
            // last sighting while later statuses are written.
            if (newValue == DbBackupStateEnum.InProgress)
            {
                LastTimeWhenBackupInProgressFound = OverallStatusLastUpdateTime;
            }
        }

        /// <summary>Internal status; the backup state of the Alarm database, irrespective of other databases.</summary>
        internal DbBackupStatusSingle BackupStatusAlarmDb = new DbBackupStatusSingle();

        /// <summary>Internal status; the backup state of the Config database, irrespective of other databases.</summary>
        internal DbBackupStatusSingle BackupStatusConfigDb = new DbBackupStatusSingle();

        /// <summary>Internal status; the backup state of the Data database, irrespective of other databases.</summary>
        internal DbBackupStatusSingle BackupStatusDataDb = new DbBackupStatusSingle();

        /// <summary>Internal status; the backup state of the shared table database, irrespective of other databases.</summary>
        internal DbBackupStatusSingle BackupStatusDataSTDb = new DbBackupStatusSingle();

        /// <summary>Internal status; the backup state of the Realtime database, irrespective of other databases.</summary>
        internal DbBackupStatusSingle BackupStatusRealtimeDb = new DbBackupStatusSingle();
    }
}
