/*
 * Stores emission history documents sorted by a composite string key and finds the one for a
 * facility, unit/stack/pipe and quarter. AssembleKey builds the key, and get_ItemOrNothing first
 * tries that exact key and then scans the stored documents.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Lantarel.Breeze.OfficialData
{
    public class HistoryEmissionDocCollection : SortedList<string, HistoryEmissionDoc>
    {
        #region "Sorted List methods"
        /// <summary>
        /// The key is "hf.", then ORIS zero-padded to six digits, the trimmed upper-case ids, the
        /// year, 'Q' and the quarter number. ORIS 1234 with " cs01" gives "hf.001234.CS01."
        /// followed by year, 'Q' and quarter. uspIDs must not be null.
        /// </summary>
        internal static string AssembleKey(int oris, string uspIDs, DateTime anydateinQuarter)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            text.Append("hf.");
            text.Append(oris.ToString("000000"));
            text.Append('.');
            text.Append(uspIDs.ToUpper().Trim());
            text.Append('.');
            text.Append(anydateinQuarter.Year);
            text.Append('Q');
            text.Append(Common.General.CalendarRoutines.GetQuarterNumber(anydateinQuarter));
            return text.ToString();
        }

        public HistoryEmissionDoc get_ItemOrNothing(int oris, string uspID, DateTime anyDateInQuarter)
        {
            HistoryEmissionDoc item;
            string key = AssembleKey(oris, uspID, anyDateInQuarter);
            // The exact key is a sorted-list lookup, so it only hits when uspID matches the stored
            // id string once trimmed and upper-cased.
            if (TryGetValue(key, out item))
            {
                return item;
            }

            //      we have failed to find the survey for a Unit/Stack/pipe in a quarter,
            //      try to find the survey for the unit in at least the quarter
            DateTime firstDateInQuarter = Common.General.CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter);
            // The fallback walks Values in key order and returns the first document with the same
            // ORIS and quarter start whose ids include uspID, or null when none does.
            foreach (HistoryEmissionDoc when in Values)
            {
                HistoryEmissionDoc hEDoc;
                hEDoc = when;
                if (hEDoc.ORIS == oris && hEDoc.FirstDateInQuarter == firstDateInQuarter && hEDoc.ContainsUSPID(uspID))
                {
                    return hEDoc;
                }
            }

            return null;
        }
        #endregion
    }
}
