#pragma warning disable 1591

namespace ZaltaDex {
    internal static class CgaLinReasonCodes {
        // Additional value used in code:
        public const string cstrLinearityCanonicalReasonCode_QA = "QA";
        public const string cstrLinearityCanonicalReasonCode_DIAG = "DIAG";

        public const string cstrLinearityCanonicalReasonCode_INITIAL = "INITIAL";
        public const string cstrLinearityCanonicalReasonCode_RECERT = "RECERT";
        public const string cstrLinearityCanonicalReasonCode_ABBR = "ABBR";
        public const string cstrLinearityCanonicalReasonCode_OFFLINE = "OFFLINE";
        public const string cstrLinearityCanonicalReasonCode_INVALID = "INVALID";
        /// <summary> Deprecated: No change in behavior when impoting data, </summary>
        public const string cstrLinearityDeprecatedReasonCode_Cert = "C";
        public const string cstrLinearityDeprecatedReasonCode_Diag = "D";
        public const string cstrLinearityDeprecatedReasonCode_Recert = "R";
        public const string cstrLinearityDeprecatedReasonCode_Q = "Q"; // Only for Import from User File
        /// <summary>
        /// This is the same string as the canonical QA code, so a value of "QA" matches both
        /// constants.
        /// </summary>
        public const string cstrLinearityDeprecatedReasonCode_QA = "QA";
        public const string cstrLinearityDeprecatedReasonCode_Grace = "G";
        public const string cstrLinearityDeprecatedReasonCode_RecertQA = "RQ";
        public const string cstrLinearityDeprecatedReasonCode_RecertGrace = "RG";
        public const string cstrLinearityDeprecatedReasonCode_Offline = "OL";
        public const string cstrLinearityDeprecatedReasonCode_Abbr = "AL";
    }
    internal enum PIDPartEnum {
        /// <summary>
        /// The members are declared out of numeric order; by value they run Unit 1, ParamGroup 2,
        /// GroupItem 3, Regs 4, TimeType 5.
        /// </summary>
        clngPIDPart_Unit = 1,
        clngPIDPart_ParamGroup = 2,
        clngPIDPart_TimeType = 5,
        clngPIDPart_Regs = 4,
        clngPIDPart_GroupItem = 3,
        /// <summary> -5 </summary>
        clngPIDPart_TimeType_Either7Or8 = -5
    }
    internal enum PIDTimeTypeEnum {
        clngPIDTimeType_None = 0,
        clngPIDTimeType_RT = 1,
        /// <summary>
        /// Implicit values continue from RT: ShortAvg 2, LongAvg 3, DerivedAvg 4, Event 5. No
        /// member has 6, because InFreqRT7 is set explicitly to 7.
        /// </summary>
        clngPIDTimeType_ShortAvg,
        clngPIDTimeType_LongAvg,
        clngPIDTimeType_DerivedAvg,
        clngPIDTimeType_Event,
        clngPIDTimeType_InFreqRT7 = 7,
        clngPIDTimeType_InFreqRT8,
        clngPIDMinTimeType = clngPIDTimeType_None,
        /// <summary>
        /// The bounds span 0 to 8, so a check between them also admits the unnamed 6.
        /// </summary>
        clngPIDMaxTimeType = clngPIDTimeType_InFreqRT8
    }
    internal enum TimeFormatEnum {
        // TimeFormat
        // Long = 1
        // Medium = 2
        // Short = 3
        TimeFormat_LongTime = -3,
        TimeFormat_MediumTime = -2,
        /// <summary>
        /// The time-only formats use -3 to -1, below the base formats 0 to 2 and the short-date
        /// formats 10 to 13, so the three ranges never overlap.
        /// </summary>
        TimeFormat_ShortTime = -1,
        TimeFormat_HourMinute = 0,
        TimeFormat_HourMinuteSecond = 1,
        TimeFormat_Hour = 2,
        TimeFormat_ShortDateHourMinute = 10, // =HrMin + Long
        TimeFormat_ShortDateHourMinuteSecond = 11, // 1+10
        TimeFormat_ShortDateHour = 12, //2+10
        TimeFormat_ShortDate = 13 // 3+10
    }
    internal enum UFFirstDayOfWeekEnum {
        // FirstDayOfWeek
        UFFirstDayOfWeek_UseDefault = 0,
        /// <summary>
        /// Zero names no day and defers to the default, so the named days start at 1.
        /// </summary>
        UFFirstDayOfWeek_Sunday = 1,
        UFFirstDayOfWeek_Monday = 2
    }
}
