/*
 * Declares enums that number the parts of a PID and its time types.
 */
namespace ZaltaDex
{
    enum PIDPartEnum
    {
        /// <summary>
        /// Values do not follow declaration order: Regs is 4 and TimeType is 5. TimeType_Either7Or8
        /// is TimeType's value negated.
        /// </summary>
        clngPIDPart_Unit = 1,
        clngPIDPart_ParamGroup = 2,
        clngPIDPart_TimeType = 5,
        clngPIDPart_Regs = 4,
        clngPIDPart_GroupItem = 3,
        clngPIDPart_TimeType_Either7Or8 = -5
    }
    enum PIDTimeTypeEnum
    {
        clngPIDTimeType_None = 0,
        clngPIDTimeType_RT = 1,
        clngPIDTimeType_ShortAvg = 2,
        clngPIDTimeType_LongAvg = 3,
        clngPIDTimeType_DerivedAvg = 4,
        clngPIDTimeType_Event = 5,
        clngPIDTimeType_InFreqRT7 = 7,
        clngPIDTimeType_InFreqRT8 = 8,
        /// <summary>
        /// Min and max share 0 and 8 with None and InFreqRT8, bounding the range 0 to 8, in which 6
        /// has no member.
        /// </summary>
        clngPIDMinTimeType = 0,
        clngPIDMaxTimeType = 8
    }
}
