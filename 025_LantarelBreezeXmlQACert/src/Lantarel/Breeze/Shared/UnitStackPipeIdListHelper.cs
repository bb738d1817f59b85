/*
 * Records unit and stack-pipe ids in a list in first-seen order, adding each id once and
 * remembering the last id seen.
 */
using System.Collections.Generic;

namespace Lantarel.Breeze.Shared
{
    internal static class UnitStackPipeIdListHelper
    {
        internal static void AddUspIdToListIfMissing(List<string> uspidsFound, ref string mostRecentUspId,
            string unitIdToCheck, string stackPipeIdToCheck)
        {
            if (!string.IsNullOrWhiteSpace(stackPipeIdToCheck))
            {
                if (!string.IsNullOrWhiteSpace(unitIdToCheck))
                {
                    // The unit id is recorded first, so unit "U1" with stack "S1" appends "U1"
                    // then "S1", leaving "S1" as the most recent.
                    AddUspIdToListIfMissing(uspidsFound, ref mostRecentUspId, unitIdToCheck, null);
                }

                unitIdToCheck = stackPipeIdToCheck;
            }

            if (string.IsNullOrWhiteSpace(unitIdToCheck))
            {
                return;
            }

            // Repeating the most recent id returns without searching the list.
            if (string.Compare(mostRecentUspId, unitIdToCheck) == 0)
            {
                return;
            }

            mostRecentUspId = unitIdToCheck;
            if (!uspidsFound.Contains(mostRecentUspId))
            {
                uspidsFound.Add(mostRecentUspId);
            }
        }
    }
}
