/*
 * Static helpers that create, reuse and deactivate alarm records through dbil.CedarDBAlarms, where
 * the caller owns the current record through a ref Alarm. WritePersistentAlarm keeps the caller's
 * record while it still matches the request. Otherwise it deactivates that record and writes a new
 * active one via WriteAlarm. Each helper catches its exceptions and raises a warning instead of
 * throwing. After a failure the ref can be left null, and WriteAlarm returns null.
 */
using System;

using Lantarel.C6.DBIL.F40;
using Lantarel.C6.Messages;

using StringComparison = System.StringComparison;

/******************************************************************************//******************************************************************************/
/******************************************************************************//******************************************************************************/
/**********************************  Internal  ********************************//*********************************  Internal  ***********************************/

/******************************************************************************//******************************************************************************/
/******************************************************************************//******************************************************************************/

/**********************************  Internal  ********************************//*********************************  Internal  ***********************************/
internal class ZZAlarmHelpers
{
    // //
    private ZZAlarmHelpers()
    {
    }

    // //
    internal static void WritePersistentAlarm(DBILMain dbil, string siteID, ref Alarm alarm, int resetIntervalSeconds, string category, AlarmSeverityEnum severity, string alarmMsg, string alarmSource, bool differentAlarmMsgCreatesNewAlarm = true)
    {
        try
        {
            // The record is kept only if it became active on today's date and the reset interval
            // has not passed (0 or less disables that check). With
            // differentAlarmMsgCreatesNewAlarm, the text must also match ignoring case, and the
            // severity and category must match too. For example, with an interval of 14400 and an
            // active time of 08:00, a call at 12:00 replaces the record, and so does any call
            // after midnight.
            DateTime dtActiveDate = DateTime.Now;

            //
            if (alarm != null
                && alarm.ActiveDate.Date == dtActiveDate.Date
                && !(resetIntervalSeconds > 0 && dtActiveDate >= alarm.ActiveDate.AddSeconds(resetIntervalSeconds))
                && !(differentAlarmMsgCreatesNewAlarm == true && string.Equals(alarm.AlarmMsg, alarmMsg, StringComparison.OrdinalIgnoreCase) == false)
                && alarm.Severity == severity
                && string.Equals(alarm.Category, category, StringComparison.OrdinalIgnoreCase)
                )
            {
                // do not deactivate existing alarm message (too much spam when disk space is low)
            }
            else
            {
                // Because DeactivateAlarm sets alarm to null, the null check below then writes a
                // new record.
                DeactivateAlarm(dbil, ref alarm);
            }

            //
            if (alarm == null)
                alarm = WriteAlarm(dbil, siteID, category, severity, alarmMsg, alarmSource, leaveAlarmActive: true);
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "ZZ-0238", "Cannot write persistent alarm; '" + alarmMsg + "' [" + alarmSource + "]", ex);
        }
    }

    // //
    internal static void DeactivateAlarm(DBILMain dbil, ref Alarm alarm)
    {
        try
        {
            // Only an alarm that is still active is inactivated, and only if a connection was
            // given.
            if (alarm != null && alarm.IsActive && dbil != null)
            {
                alarm.Inactivate(dbil.CedarDBAlarms, null);
            }
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "ZZ-0239", "Cannot deactivate alarm", ex);
        }
        // The ref is cleared even when the alarm was already inactive or inactivation threw, so
        // the caller stops tracking that record either way.
        alarm = null;
    }

    // //
    internal static Alarm WriteAlarm(DBILMain dbil, string siteID, string category, AlarmSeverityEnum severity, string alarmMsg, string alarmSource, bool leaveAlarmActive = false)
    {
        try
        {
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "ZZ-0240", string.Format(">>>>>>>> ALARM: {0}, {1}: {2} [{3}]", category, severity.ToString().ToUpper(), alarmMsg, alarmSource));

            DateTime dtActiveDate = DateTime.Now;
            DateTime? dtInactiveDate = null;
            // With leaveAlarmActive false, the record is written already inactive, with the same
            // active and inactive time.
            if (!leaveAlarmActive)
                dtInactiveDate = dtActiveDate;

            return dbil.CedarDBAlarms.CreateNewAlarmRecord(siteID, category, severity, alarmMsg, dtActiveDate, dtInactiveDate, null, null, alarmSource);
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "ZZ-0241", "Cannot create alarm", ex);
            return null;
        }
    }
}
