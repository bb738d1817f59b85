/*
 * Declares enums that select a time display format and the first day of the week.
 */
namespace ZaltaDex
{
    enum TimeFormatEnum
    {
        /// <summary>
        /// Negative members are the long, medium and short time forms. Members 10 to 12 are members
        /// 0 to 2 plus 10 with a short date added.
        /// </summary>
        TimeFormat_LongTime = -3,
        TimeFormat_MediumTime = -2,
        TimeFormat_ShortTime = -1,
        TimeFormat_HourMinute = 0,
        TimeFormat_HourMinuteSecond = 1,
        TimeFormat_Hour = 2,
        TimeFormat_ShortDateHourMinute = 10,
        TimeFormat_ShortDateHourMinuteSecond = 11,
        TimeFormat_ShortDateHour = 12,
        TimeFormat_ShortDate = 13
    }
    enum UFFirstDayOfWeekEnum
    {
        UFFirstDayOfWeek_UseDefault = 0,
        UFFirstDayOfWeek_Sunday = 1,
        UFFirstDayOfWeek_Monday = 2
    }
}
