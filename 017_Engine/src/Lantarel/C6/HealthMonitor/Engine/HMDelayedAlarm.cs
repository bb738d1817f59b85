/*
 * Raises a persistent alarm only once a condition has stayed true for a set number of seconds, and
 * withdraws it when the condition clears. Callers call Update repeatedly with the current
 * condition. The first true call records the start time, and later true calls write or refresh the
 * record through ZZAlarmHelpers.WritePersistentAlarm once InitialDelaySeconds have passed. A false
 * call resets the start time and deactivates any record. Update changes the start time, message
 * and record under LockObject, and Dispose deactivates any record still held.
 */
using System;

using Lantarel.C6.DBIL.F40;
using Lantarel.C6.Messages;

namespace Lantarel.C6.HealthMonitor.Engine
{
    // 
    internal class HMDelayedAlarm : IDisposable
    {
        // //
        internal HMDelayedAlarm(string nameForMessages, DBILMain dbil, string siteID,
            int initialDelay, int reRepeatDelay, string category, AlarmSeverityEnum severity, string alarmDesc
            )
        {
            // nameForMessages only labels the debug messages, while alarmDesc becomes the starting
            // alarm text.
            AlarmDescription = nameForMessages;  // fixed
            this.DBIL = dbil;  // fixed
            this.SiteID = siteID;  // fixed
            this.InitialDelaySeconds = initialDelay;  // fixed
            // reRepeatDelay is passed to WritePersistentAlarm, where it limits how long one alarm
            // record is reused before a new one replaces it.
            this.ResetIntervalSeconds = reRepeatDelay; // fixed
            this.Category = category;  // fixed
            this.Severity = severity;  // fixed
            this.AlarmMsg = alarmDesc;

            //
            AlarmConditionActiveStartTime = DateTime.MinValue;
        }

        //
        public readonly string AlarmDescription;

        //
        private DBILMain DBIL;

        //
        public readonly string SiteID;  // fixed

        //
        public int InitialDelaySeconds { get; private set; }  // fixed

        //
        public int ResetIntervalSeconds { get; private set; }  // fixed

        //
        public string Category { get; private set; }  // fixed

        //
        public AlarmSeverityEnum Severity { get; private set; }  // fixed

        //
        public string AlarmMsg { get; private set; }  // fixed, multithread

        //
        public DateTime AlarmConditionActiveStartTime { get; private set; }  // multithread

        //
        private Alarm AlarmRecord = null;

        //
        private readonly object LockObject = new object();

        //
        public void Update(bool alarmConditionActive, string alarmSource, string alarmMsg = null)
        {
            lock (LockObject)  // we have to single thread accessing this variable as we may get many (recently database related)
                               // exceptions at the same time, requiring one alarm
            {
                if (!alarmConditionActive)
                {
                    // alarm condition is not active

                    if (AlarmConditionActiveStartTime != DateTime.MinValue)
                    {
                        // Resetting to MinValue makes the next true call start a new delay, so a
                        // condition that drops to false even once restarts the wait from zero.
                        AlarmConditionActiveStartTime = DateTime.MinValue;
                        MessageRaising.RaiseMessage(SeverityLevel.Debug, $"{alarmSource},C6HM-0131", $"'{AlarmDescription}' alarm condition is false");
                    }
                    if (AlarmRecord != null)
                    {
                        // DeactivateAlarm also clears AlarmRecord, so a later activation writes a
                        // new record instead of reusing this one.
                        ZZAlarmHelpers.DeactivateAlarm(DBIL, ref AlarmRecord);
                    }
                }
                else
                {
                    // alarm condition is active

                    if (AlarmConditionActiveStartTime == DateTime.MinValue)
                    {
                        // For example, with InitialDelaySeconds 300 and a first true call at
                        // 10:00:00, the record is written on the first true call at or after
                        // 10:05:00. The message divides as integers, so a 90 second delay shows as
                        // 1 minute.
                        AlarmConditionActiveStartTime = ZZDateMethods.NowLocal();
                        MessageRaising.RaiseMessage(SeverityLevel.Debug, $"{alarmSource},C6HM-0129",
                            $"'{AlarmDescription}' alarm condition is true; will wait for minimum delay ({InitialDelaySeconds / 60} minutes) before creating alarm record...");
                    }

                    //
                    if (alarmMsg != null)
                    {
                        // A null alarmMsg keeps the previous text, and text that differs only in
                        // letter case is not replaced.
                        if ((AlarmMsg == null) || !string.Equals(AlarmMsg, alarmMsg, StringComparison.OrdinalIgnoreCase))
                        {
                            AlarmMsg = alarmMsg;
                        }
                    }

                    //
                    if ((ZZDateMethods.NowLocal() - AlarmConditionActiveStartTime).TotalSeconds >= InitialDelaySeconds)
                    {
                        // This runs on every true call after the delay. WritePersistentAlarm keeps
                        // the existing record while it still matches, so repeated calls do not
                        // pile up records, but a changed AlarmMsg replaces the record. A delay of
                        // 0 writes on the first true call.
                        ZZAlarmHelpers.WritePersistentAlarm(DBIL, SiteID, ref AlarmRecord, ResetIntervalSeconds, Category, Severity, AlarmMsg, $"{alarmSource},C6HM-0130", true);
                    }
                }
            }
        }

        #region "Dispose"

        private bool disposedValue = false;  // detect redundant calls

        // 
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    if (this.AlarmRecord != null)
                    {
                        ZZAlarmHelpers.DeactivateAlarm(this.DBIL, ref this.AlarmRecord);
                    }
                }
            }
            // The flag is set even when disposing is false, so a later Dispose(true) no longer
            // deactivates the record.
            this.disposedValue = true;
        }

        //
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion
    }
}
