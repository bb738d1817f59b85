namespace ZaltaDex
{
    internal static partial class UtilityFunctions
    {
    }
}
