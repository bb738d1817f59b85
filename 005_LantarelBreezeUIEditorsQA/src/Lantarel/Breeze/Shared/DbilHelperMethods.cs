using System;
using System.Windows.Forms;
using C7mDBIL;
using Lantarel.Common.General;

namespace Lantarel.Breeze.Shared
{
    /// <summary>
    /// Both helpers share one contract: any failure, thrown or reported, raises one error message
    /// and yields null, so callers must check for null rather than catch.
    /// </summary>
    internal static class DbilHelperMethods
    {

        /// <summary>
        /// Gets an initialized DBILMain object with the location and Breeze DB Connection string
        /// </summary>
        /// <param name="locationCode">Location code</param>
        /// <param name="cedarSiteId">CEDARS site ID</param>
        /// <returns>An initialized DBILMain object (null if not successful)</returns>
        internal static C7mDBIL.Main GetDbilMain_BreezeDbOnly(string locationCode, string cedarSiteId, string breezeDbConnectionString)
        {
            try
            {
                var dbilMain = new C7mDBIL.Main();
                // Setup must succeed before SetupSiteID4 is attempted; a false result stops here
                // so a half-configured object is never returned.
                if ( !dbilMain.Setup( locationCode ) )
                {
                    MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0009", "Cannot set up DBILMain [" + locationCode + "]" );
                    return null;
                }

                // Only the Breeze connection string is passed; the config, data, short-term and
                // realtime slots are deliberately null, so this object cannot reach those
                // databases.
                if ( !dbilMain.SetupSiteID4( cedarSiteId, null, null, null, null, breezeDbConnectionString ) )
                {
                    MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0010", "Cannot set up DBILMain Site ID '" + cedarSiteId + "' [" + locationCode + "]" );
                    return null;
                }

                return dbilMain;
            }
            catch ( Exception ex )
            {
                // Exceptions from construction or either setup step are turned into a message with
                // their text appended, so nothing propagates to the caller.
                MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0011", "Cannot set up DBILMain [" + locationCode + "]; " + ex.Message );
                return null;
            }
        }


        /// <summary>
        /// Gets an initialized DBILMain object with the location and connection strings. 
        /// </summary>
        /// <param name="locationCode">Location code</param>
        /// <param name="cedarSiteId">CEDARS site ID</param>
        /// <param name="configDbConnectionString">Config DB connection string</param>
        /// <param name="dataDbConnectionString">Primary data DB connection string</param>
        /// <param name="dataShortTermDbConnectionString">Short-Term data DB connection string (can be null)</param>
        /// <param name="realtimeDbConnectionString">Realtime data DB connection string (can be null)</param>
        /// <param name="breezeDbConnectionString">Breeze Manager DB connection string (can be null)</param>
        /// <returns>An initialized DBILMain object (null if not successful)</returns>
        internal static C7mDBIL.Main GetDbilMain( string locationCode, string cedarSiteId, string configDbConnectionString, string dataDbConnectionString, string dataShortTermDbConnectionString, string realtimeDbConnectionString, string breezeDbConnectionString )
        {
            try
            {
                var dbilMain = new C7mDBIL.Main();
                if ( !dbilMain.Setup( locationCode ) )
                {
                    MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0012", "Cannot set up DBILMain [" + locationCode + "]" );
                    return null;
                }

                // Site setup runs only after location setup succeeded; the short-term, realtime
                // and Breeze strings may be null and are passed through unchanged.
                if ( !dbilMain.SetupSiteID4( cedarSiteId, configDbConnectionString, dataDbConnectionString, dataShortTermDbConnectionString, realtimeDbConnectionString, breezeDbConnectionString ) )
                {
                    MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0013", "Cannot set up DBILMain Site ID '" + cedarSiteId + "' [" + locationCode + "]" );
                    return null;
                }

                return dbilMain;
            }
            catch ( Exception ex )
            {
                // Each failure path uses its own message code, so a raised message identifies
                // which step and which helper failed.
                MessageRaising.RaiseMessage( SeverityLevel.Error, "BZZ-0014", "Cannot set up DBILMain [" + locationCode + "]; " + ex.Message );
                return null;
            }
        }
    }
}
