using System.Collections.Generic;
using Lantarel.Breeze.JsonMonPlan;

namespace Lantarel.Breeze.QACertMain
{
    /// <summary>
    /// List all common objects and functions for FFTL data load and checks.
    /// </summary>
    public static class DataCheck_FFTLCommon
    {
        /// <summary>
        /// Find a system given the USPID and monitoring system ID.
        /// </summary>
        /// <param name="mp">Monitoring Plan</param>
        /// <param name="strUSPID">Unit stack pipe ID.</param>
        /// <param name="strMID">Monitoring system ID.</param>
        /// <returns>Monitoring system object found or null.</returns>
        internal static IMonitoringSystem FindSystem(MonitoringPlan mp, string strUSPID, string strMID)
        {
            // Returns the first match in plan order; if the same system ID appears under several
            // units and no unit is given, the earliest unit wins.
            foreach (IUnitStackPipe u in mp.UnitsStacksPipes_())
            {
                //Optional USPID selection.
                if (string.IsNullOrEmpty(strUSPID) == false)
                {
                    // Unit IDs compare ordinally and case-sensitively, so a differently cased ID
                    // is skipped.
                    if (u.Id_ != strUSPID)
                        continue;
                }

                foreach (IMonitoringSystem s in u.Systems_)
                {
                    // A null or empty ID on either side compares equal to the other, so a null
                    // strMID matches a system whose ID is empty and vice versa.
                    if ((s.MonitoringSystemId ?? "") == (strMID ?? ""))
                        return s;
                }
            }

            // Null means no match, including when the given unit ID exists but holds no such
            // system.
            return null;
        }

        /// <summary>
        /// Class to store any FFTL conflict identified.
        /// </summary>
        public class FFTLConflicts
        {
            /// <summary>
            /// Level of error so that the maximum level can be returned.
            /// </summary>
            public enum FFTLConflictSeverityEnum
            {
                /// <summary>
                /// Values rise with severity so callers can take the maximum across conflicts; keep
                /// new levels in this order.
                /// </summary>
                Info = 0,
                Warning = 1,
                Serious = 2,
                Failed = 3
            }

            /// <summary>
            /// Identify if this should be displayed.
            /// </summary>
            public enum FFTLConflictUserDisplayEnum
            {
                /// <summary>
                /// No must stay zero so a conflict built without a display choice stays hidden.
                /// </summary>
                No = 0,
                Yes = 1,
                YesWithMsgBox = 2
            }

            /// <summary>
            /// Severity of the issue.
            /// </summary>
            public FFTLConflictSeverityEnum Severity;

            /// <summary>
            /// Unit ID which this issue is about.
            /// </summary>
            public string UnitId;

            /// <summary>
            /// System ID which this issue is about.
            /// </summary>
            public string MID;

            /// <summary>
            /// Display in the conflict window.
            /// </summary>
            public FFTLConflictUserDisplayEnum UserDisplay;

            /// <summary>
            /// Description of the issue.
            /// </summary>
            public string Description;

            /// <summary>
            /// Blank constructor.
            /// </summary>
            private FFTLConflicts() { }

            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="lvl">Information message level.</param>
            /// <param name="unit">Unit ID.</param>
            /// <param name="system">System ID.</param>
            /// <param name="display">Display level.</param>
            /// <param name="dsc">Description of the issue.</param>
            internal FFTLConflicts(FFTLConflictSeverityEnum lvl, string unit, string system, FFTLConflictUserDisplayEnum display, string dsc)
            {
                Severity = lvl;
                UnitId = unit;
                MID = system;
                UserDisplay = display;
                Description = dsc;
            }
        }
    }
}
