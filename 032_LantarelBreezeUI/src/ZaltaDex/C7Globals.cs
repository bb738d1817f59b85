using Lantarel.Common.General;

namespace ZaltaDex
{
    public delegate void MessageEventHandler(ElriraMsgs.MsgTypeEnum lngMsgType, string strDescription);

    internal enum PIDPartEnum
    {
        clngPIDPart_Unit = 1,
        clngPIDPart_ParamGroup = 2,
        clngPIDPart_GroupItem = 3,
        clngPIDPart_Regs = 4,

        clngPIDPart_TimeType = 5,
        /// <summary>
        /// The value is the negation of clngPIDPart_TimeType, 5.
        /// </summary>
        clngPIDPart_TimeType_Either7Or8 = -5 //flag that constructing query and for RT time type need CASE to pick between 7 and 8 when filling out PID version # and entity type
    }

    internal enum PIDTimeTypeEnum
    {
        clngPIDTimeType_None = 0,
        clngPIDTimeType_RT = 1,
        clngPIDTimeType_ShortAvg = 2,
        clngPIDTimeType_LongAvg = 3,
        clngPIDTimeType_DerivedAvg = 4,
        clngPIDTimeType_Event = 5,

        clngPIDTimeType_InFreqRT7 = 7, //these are not real enums from the DB but rather what entity ID suffix maps to, they differ by plant type
        clngPIDTimeType_InFreqRT8 = 8, //these are not real enums from the DB but rather what entity ID suffix maps to, they differ by plant type

        /// <summary>
        /// Bounds span 0 to 8, including 6, which has no member, so a range check alone accepts 6.
        /// </summary>
        clngPIDMinTimeType = clngPIDTimeType_None,
        clngPIDMaxTimeType = clngPIDTimeType_InFreqRT8
    }

    internal enum TimeFormatEnum
    {
        /// <summary>
        /// Negative members are the named short, medium and long formats. Zero and above are fixed
        /// layouts, and those from 10 add a date.
        /// </summary>
        TimeFormat_LongTime = 3 * -1,
        TimeFormat_MediumTime = 2 * -1,
        TimeFormat_ShortTime = 1 * -1,
        TimeFormat_HourMinute = 0,
        TimeFormat_HourMinuteSecond = 1,
        TimeFormat_Hour = 2,
        TimeFormat_ShortDateHourMinute = 10,
        TimeFormat_ShortDateHourMinuteSecond = 11,
        TimeFormat_ShortDateHour = 12,
        TimeFormat_ShortDate = 13
    }

    internal enum UFFirstDayOfWeekEnum
    {
        UFFirstDayOfWeek_UseDefault = 0,
        UFFirstDayOfWeek_Sunday = 1,
        UFFirstDayOfWeek_Monday = 2
    }
}

namespace Lantarel.Breeze.UI
{

    /// <summary>
    /// Represents the types of outputs (log, QA, report) that can be downloaded from DB. This list
    /// will get bigger over time so it's specified bitwise
    /// </summary>
    [System.Flags]
    public enum DownloadOutputFilesFromDbOptions
    {
        None = 0,
        /// <summary>
        /// Each option takes its own bit, so AllFiles is 1 | 2 | 4 = 7 and LogAndDiagnosticFiles is
        /// 6. A new option takes 1 &lt;&lt; 3 = 8.
        /// </summary>
        ReportFile = 1 << 0,
        LogFile = 1 << 1,
        DiagnosticDataFiles = 1 << 2,
        LogAndDiagnosticFiles = LogFile | DiagnosticDataFiles,
        AllFiles = LogFile | DiagnosticDataFiles | ReportFile
    }

}
