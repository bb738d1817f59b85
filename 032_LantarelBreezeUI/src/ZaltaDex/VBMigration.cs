using System;
using System.Collections.Generic;
using CodeArchitects.VB6Library;
using System.Windows.Forms;


namespace ZaltaDex
{
    static class VBMigration
    {
        public static C7mUtilityLib.CUMain GetCUtilInstance()
        {
            return new C7mUtilityLib.CUMain();
        }



        public static void DebugAssertDynamic(bool condition)
        {
        }
        /// <summary>
        /// Sets every element to VB6Helpers.EmptyDate so later code can compare slots against that
        /// value rather than against DateTime's default.
        /// </summary>
        public static void InitializeDateArray(DateTime[] adtmArray)
        {
            //this ensures that each elment os set to the ebmpty byte data specified in VB 
            for (int x = 0; x < adtmArray.GetLength(0); x++)
                adtmArray[x] = VB6Helpers.EmptyDate;
        }
        /// <summary>
        /// Replaces the null defaults with empty strings, so callers can use elements without null
        /// checks.
        /// </summary>
        public static void InitializeStringArray(string[] astrArray)
        {
            //this ensures that each elment os set to the ebmpty byte data specified in VB 
            for (int x = 0; x < astrArray.GetLength(0); x++)
                astrArray[x] = "";
        }
        /// <summary>
        /// Both dimensions are walked, so every cell of the 2D array ends up as an empty string.
        /// </summary>
        public static void InitializeStringArray2D(string[,] astrArray)
        {
            //this ensures that each elment os set to the ebmpty byte data specified in VB 
            for (int x = 0; x < astrArray.GetLength(0); x++)
            {
                for (int y = 0; y < astrArray.GetLength(1); y++)
                    astrArray[x, y] = "";
            }
        }
        /// <summary>
        /// A null reference or a database null gives VB6Helpers.EmptyDate instead of being passed
        /// to CDate.
        /// </summary>
        public static DateTime NzDate_(dynamic varInput)
        {
            if (varInput == null || VB6Helpers.IsNull(varInput))
            {
                return VB6Helpers.EmptyDate;
            }
            else
            {
                return VB6Helpers.CDate(varInput);
            }
        }

        /// <summary>
        /// A null collection gives null back, not an empty list, so callers must check for it. Each
        /// item is cast to T, and a wrong type throws partway through.
        /// </summary>
        public static List<T> ConvertCollection6ToListOfT<T>(CodeArchitects.VB6Library.Collection6 col)
        {
            if (col == null)
            {
                return null;
            }
            else
            {
                List<T> ltObjOut = new List<T>();
                foreach (T item in col)
                {
                    ltObjOut.Add(item);
                }
                return ltObjOut;
            }
        }
    }

}
