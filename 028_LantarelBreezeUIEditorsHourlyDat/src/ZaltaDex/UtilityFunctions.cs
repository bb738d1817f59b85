using System.Windows.Forms;

namespace ZaltaDex
{
    static partial class UtilityFunctions
    {
    }
}
