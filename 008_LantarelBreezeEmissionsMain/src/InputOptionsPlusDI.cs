/*
 * Extends the run's input options with the two database services a run needs (a DI1Main and a DBIL
 * Main) and checks the options before processing. The copy constructor carries every option across
 * and rebuilds the three list options as new lists. LoadCedarDI releases any existing services,
 * logs each connection string with its password masked, builds the DI and then the DBIL, and
 * confirms the run record when a run id is given. When a plan id is set, LoadMonPlan needs
 * LoadCedarDI to have succeeded first, because it reads the plan through BreezeDB. Verify then
 * logs every problem it finds and returns false if any of them is an error.
 */
using Lantarel.Breeze.General;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Common.General;
using C7mDI;
using C7mDBIL;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Lantarel.Breeze.EmissionsMain
{
    public class InputOptionsPlusDI : InputOptions, IDisposable
    {
        /// <summary>
        /// Stores the given services without setting them up; if either is null, CedarSetupIsOK
        /// stays false until LoadCedarDI succeeds.
        /// </summary>
        public InputOptionsPlusDI(DI1Main di, Main dbil)
        {
            mCedarDI = di;
            mDBIL = dbil;
        }

        public InputOptionsPlusDI(InputOptions options, DI1Main di, Main dbil)
        {
            FirstDateInQuarter = options.FirstDateInQuarter;
            ORIS = options.ORIS;
            UnitID = options.UnitID;
            BreezeRunRecordId = options.BreezeRunRecordId;
            LogDocName = options.LogDocName;
            OutputDocName = options.OutputDocName;
            MonPlanGuidToLoad = options.MonPlanGuidToLoad;
            MonPlan = options.MonPlan;
            QAData = options.QAData;
            SQLSiteID = options.SQLSiteID;
            SQLConfigConnection = options.SQLConfigConnection;
            SQLDataConnection = options.SQLDataConnection;
            SQLShortTermDataConnection = options.SQLShortTermDataConnection;
            SQLRealtimeConnection = options.SQLRealtimeConnection;
            SQLBreezeConnection = options.SQLBreezeConnection;
            StopForErrors = options.StopForErrors;
            MakeCsvFiles = options.MakeCsvFiles;

            RoundOpTimesToQuarterHour = options.RoundOpTimesToQuarterHour;
            
            // A null list on the source becomes an empty list here, and ToArray takes a snapshot,
            // so adding to or removing from these lists does not change the source's lists.
            LKAnalyzerUsagePeriods = new List<ILKAnalyzerUsagePeriod>(options.LKAnalyzerUsagePeriods?.ToArray() ?? Enumerable.Empty<ILKAnalyzerUsagePeriod>());
            DataImportOverridePeriods = new List<IDataImportOverridePeriod>(options.DataImportOverridePeriods?.ToArray() ?? Enumerable.Empty<IDataImportOverridePeriod>());
            SubpartTTTTUnits = new List<BreezeConfigSubpartTTTTUnit>(options.SubpartTTTTUnits?.ToArray() ?? Enumerable.Empty<BreezeConfigSubpartTTTTUnit>());

            SubmissionComment = options.SubmissionComment;
            LogComment = options.LogComment;

            mCedarDI = di;
            mDBIL    = dbil;
        }


        //=================================================================
        // Implementation of IDisposable

        bool mIsDisposed = false;

        /// <summary>
        /// Only sets the flag and suppresses finalization; the held DI and DBIL are torn down only
        /// when LoadCedarDI replaces them.
        /// </summary>
        public void Dispose()
        {
            if (mIsDisposed == true) { return; }

            GC.SuppressFinalize(this);

            mIsDisposed = true;
        }


        //==================

        DI1Main mCedarDI;

        public DI1Main CedarDI
        {
            get { return mCedarDI; }
        }

        public CedarDBBreeze BreezeDB
        {
            // Null when the DBIL was never set up or its setup failed, since a failed LoadCedarDI
            // clears mDBIL.
            get { return this.mDBIL?.CedarDBBreeze; }
        }

        private static string HidePassword(string connection)
        {
            if (string.IsNullOrEmpty(connection)) { return connection; }
            // Masks the value of any password or pwd pair, in any letter case, up to the next
            // semicolon; e.g. "Server=x;Pwd = abc;Db=y" becomes "Server=x;Pwd=*****;Db=y".
            return Regex.Replace(connection, @"(password|pwd)\s*=\s*[^;]*", "$1=*****", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// Returns true only when both services were built and, if a run id was given, its run
        /// record was found. A missing run record returns false but leaves both services in place,
        /// so CedarSetupIsOK can still be true afterward.
        /// </summary>
        internal bool LoadCedarDI()
        {
            // Each existing service is torn down and disposed before being replaced, so repeated
            // calls rebuild from scratch and do not keep the old connections.
            if (mCedarDI is not null)
            {
                mCedarDI.Teardown();
                mCedarDI.Dispose();
                mCedarDI = null;
            }
            if (mDBIL is not null)
            {
                mDBIL.Teardown();
                mDBIL.Dispose();
                mDBIL = null;
            }

            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-0979", string.Format("SiteID={0}", SQLSiteID));
            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-0980", string.Format("Config Connection  ={0}", HidePassword(SQLConfigConnection)));
            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-0981", string.Format("Data Connection    ={0}", HidePassword(SQLDataConnection)));
            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-0982", string.Format("DataST Connection  ={0}", HidePassword(SQLShortTermDataConnection)));
            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-1381", string.Format("Realtime Connection={0}", HidePassword(SQLRealtimeConnection)));
            MessageRaising.RaiseMessage(SeverityLevel.Info,    "BEM-1301", string.Format("Breeze Connection  ={0}", HidePassword(SQLBreezeConnection)));


            bool diSetupOK;
            // Setup success comes back through the out flag, not an exception; stopOnError is
            // false here.
            mCedarDI = new DI1Main(SQLSiteID, "", SQLConfigConnection, 
                                   SQLDataConnection, SQLShortTermDataConnection, SQLRealtimeConnection, 
                                   SQLBreezeConnection, stopOnError: false, out diSetupOK);
            if (diSetupOK == false)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1343",  "Cannot setup DI");
                // The DBIL was already cleared above, so after this failure neither service from
                // any earlier setup remains.
                mCedarDI = null;
                return false;
            }


            mDBIL = new Main();
            // Site setup is attempted only if the general Setup succeeds; otherwise it counts as a
            // DBIL failure.
            bool setupContinue = mDBIL.Setup();
            bool dbilSetupOK;
            if (setupContinue) { dbilSetupOK = mDBIL.SetupSiteID4(SQLSiteID, SQLConfigConnection, SQLDataConnection, SQLShortTermDataConnection, SQLRealtimeConnection, SQLBreezeConnection); }
            else               { dbilSetupOK = false; }
            if (dbilSetupOK == false)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1344", "Cannot setup DBIL");
                // The DI stays assigned here, but CedarSetupIsOK still reports false because it
                // needs both services.
                mDBIL = null;
                return false;
            }


            // Guid.Empty means no run id was given, so the lookup is skipped; Verify reports that
            // case as an error separately.
            if (this.BreezeRunRecordId != Guid.Empty
                && mDBIL.CedarDBBreeze.GetBreezeRun(this.SQLSiteID, this.BreezeRunRecordId) is null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1345", string.Format("Cannot find BreezeRun record {0}", this.BreezeRunRecordId.ToString()));
                return false;
            }


            return true;
        }

        /// <summary>
        /// Checks only that both references are set; it does not recheck setup or the run record.
        /// </summary>
        public bool CedarSetupIsOK
        {
            get
            {
                if (mCedarDI is not null
                    && this.mDBIL is not null)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }


        private Main mDBIL;

        /// <summary>
        /// With no plan id, the plan already in MonPlan is used as is, and the result only says
        /// whether one is present; otherwise the plan is fetched and deserialized again.
        /// </summary>
        internal bool LoadMonPlan()
        {
            if (MonPlanGuidToLoad is null)
            {
                // Caller is providing a certificational plan already (and took responsibility for loading it)
                // Requirements for that to work:
                // * It will have already been validated (during load, or during submission)
                // * If the monitoring plan was amended since time being loaded, then caller will have to re-load it


                if (MonPlan is not null) //  This can match either Cert-In-Progress, Certified, or Submitted-ForReview 
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            // Clearing the plan before the lookup means a false return below never leaves an
            // earlier plan in MonPlan, so Verify will flag it.
            MonPlan = null;  //Ensure Additional Info is removed now.

            // BreezeDB is null unless LoadCedarDI succeeded, so this call depends on that step.
            BreezeEcmpsDoc doc = this.BreezeDB.GetECMPSOfficialDocumentRecord(SQLSiteID, MonPlanGuidToLoad);
            if (doc is null) { return false; }

            // A null record id is passed as an empty string, and ambiguous enum values in the
            // document are accepted instead of failing the load.
            var monPlanWrapper = new MonitoringPlanWrapper();
            //Deserialize doc here

            if (monPlanWrapper.DeserializeFromString(doc.RecordID?.ToString() ?? "", doc.DocContent, allowAmbiguousEnumValue: true) == false)
            { return false; }

            MonPlan = monPlanWrapper.RawMP;

            return true;
        }

        /// <summary>
        /// Runs every check instead of stopping at the first, so one call logs all errors; the date
        /// warnings do not change the result.
        /// </summary>
        internal bool Verify()
        {
            bool inputsAreOK = true;
            DateTime today = DateTime.Now.Date;


            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0108", string.Format("FirstDateInQuarter={0}.", FirstDateInQuarter.ToShortDateString()));
            // Years outside 2000 to 2099 are rejected before the quarter-start check runs.
            if ((FirstDateInQuarter.Year < 2000) | (FirstDateInQuarter.Year > 2099))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0092", string.Format("FirstDateInQuarter ({0}) is invalid. Cannot continue.", FirstDateInQuarter));
                inputsAreOK = false;
            }
            else if (CalendarRoutines.GetFirstDateInQuarter(FirstDateInQuarter) != FirstDateInQuarter)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0093", string.Format("FirstDateInQuarter ({0})  is not the first date in a quarter. Cannot continue.", FirstDateInQuarter));
                inputsAreOK = false;
            }
            else if (FirstDateInQuarter > today)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0094", string.Format("FirstDateInQuarter ({0}) is later than today's date ({1}).", FirstDateInQuarter, today));
            }
            else if (FirstDateInQuarter > CalendarRoutines.GetFirstDateInPreviousQuarter(today))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0095", string.Format("FirstDateInQuarter ({0}) is later than the start of the most recent complete quarter ({1}).",
                                                       FirstDateInQuarter, CalendarRoutines.GetFirstDateInPreviousQuarter(today)));
            }


            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0489", string.Format("ORIS={0}, UnitID={1}.", ORIS, UnitID));

            if (CedarSetupIsOK == false)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0096", "CeDAR DI has not been setup successfully. Cannot continue without a CeDAR DI.");
                inputsAreOK = false;
            }

            if (MonPlan is null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0103", "Monitoring plan is Nothing.");
                inputsAreOK = false;
            }
            else
            {
                // The ORIS values must be exactly equal.
                if (this.MonPlan.OrisCode != ORIS)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0104", string.Format("ORIS '{0}' does not match the monitor plan ORIS '{1}'.", ORIS, MonPlan.OrisCode));
                    inputsAreOK = false;
                }

                // The unit lookup runs only when a plan exists, so a missing plan yields one error
                // rather than two.
                var liveUSP = MonPlan.FindUnitStackPipe_(UnitID);
                if (liveUSP is null)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0105", string.Format("Unit/stack/pipe '{0}' is not defined in the monitor plan.", UnitID));
                    inputsAreOK = false;
                }
            }

            // Without a run id the run's log cannot be written to the database, so this is an
            // error even though LoadCedarDI may have accepted the options.
            if (this.BreezeRunRecordId == Guid.Empty)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1348",  "BreezeRun record Id not provided. Cannot write logs to database.");
                inputsAreOK = false;
            }

            // Both the error and success paths end here, so StopForErrors is always logged.
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0490", string.Format("StopForErrors={0}.", StopForErrors.ToString()));
            return inputsAreOK;
        }
    }
}
