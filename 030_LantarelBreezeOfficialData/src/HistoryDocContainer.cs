/*
 * Loads official emission (EM) and QA/certification documents for one site from the Breeze
 * database, parses each one into a history document object and keeps the results in two
 * collections. The constructor fixes the site, connection string, ORIS and top-level USP ID that
 * every query uses, and it creates the empty collections once. Neither parse method clears the
 * collections, so results build up across calls. Each parse method opens its own DBIL, disposes it
 * at the end, reports problems through MessageRaising and raises ParseFolderProgressChanged after
 * each record. A method returns false early if DBIL setup or the list query fails; it also returns
 * false if any single record fails, but it still processes the remaining records.
 */
using C7mDBIL;
using Lantarel.Breeze.Shared;
using Lantarel.Breeze.XmlEmissions;
using Lantarel.Breeze.XmlQACert;
using Lantarel.Common.General;
using System;
using System.Collections.Generic;

namespace Lantarel.Breeze.OfficialData
{
    public class HistoryDocContainer
    {
        private string mCedarSiteId;
        private string mBreezeDbConnectionString;
        /// <summary>
        /// mOris and mTopLevelUspId, with the site ID, limit which documents both list queries
        /// return.
        /// </summary>
        private int mOris;
        private string mTopLevelUspId;

        /// <summary>
        /// Emission docs are stored under doc.Key, while QA docs are added without a key, so only
        /// the emission side can detect duplicates.
        /// </summary>
        private HistoryEmissionDocCollection mEmissionDocs;
        private HistoryQACertDocCollection mQACertDocs;

        public HistoryDocContainer(string cedarSiteId, string breezeDbConnectionString, int oris, string toplevelUspId)
        {
            mCedarSiteId = cedarSiteId;
            mBreezeDbConnectionString = breezeDbConnectionString;
            mOris = oris;
            mTopLevelUspId = toplevelUspId;

            mEmissionDocs = new HistoryEmissionDocCollection();
            mQACertDocs = new HistoryQACertDocCollection();
        }

        //Define the custom event handler, taking 2 parameters: sender and event args
        public delegate void ParseFolderProgressChangedEventHandler(object sender, HistoryDocParsedEvent e);

        //Define the event based on the EventHandler
        public event ParseFolderProgressChangedEventHandler ParseFolderProgressChanged;

        //properties
        public string CedarSiteId { get { return mCedarSiteId; } }
        public string BreezeDbConnectionString { get { return mBreezeDbConnectionString; } }
        public HistoryEmissionDocCollection EmissionDocs { get { return mEmissionDocs; } }
        public HistoryQACertDocCollection QACertDocs { get { return mQACertDocs; } }

        /// <summary>
        /// Gets the EM record list, then loads each record again by RecordID to obtain its content
        /// before parsing it.
        /// </summary>
        public bool ParseEmissionDocs()
        {
            bool success = true;

            // A null result means the DBIL could not be built; the method reports this and ends
            // before reading anything.
            Main dbil = DbilHelperMethods.GetDbilMain_BreezeDbOnly("BOD-0167", mCedarSiteId, mBreezeDbConnectionString);
            if (dbil == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0168", "Can't access official data EM documents; cannot set up DBIL");
                return false;
            }

            // The using block disposes the DBIL on every exit, including the return inside the
            // catch below.
            using (dbil)
            {
                //select the EM documents
                IList<BreezeEcmpsDoc> recordList;
                try
                {
                    recordList = dbil.CedarDBBreeze.GetECMPSOfficialDocumentRecords(mCedarSiteId, "EM", false, mOris, mTopLevelUspId);
                }
                catch (Exception ex)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0161", "Can't access official data EM documents.", ex.Message);
                    return false;
                }

                //get the document data, create objects, add objects to parsed document list
                int totalDocs = recordList.Count;
                int docsParsed = 0;
                foreach (BreezeEcmpsDoc record in recordList)
                {
                    // If EMFirstDayOfQuarter is null, the default DateTime is used instead, so
                    // this message shows year 1 rather than failing.
                    MessageRaising.RaiseMessage(SeverityLevel.Debug, "BOD-0162", 
                        string.Format("Loading {0} data for {1} {2}, {3} q{4} from '{5}'...", 
                        record.DocType, record.Oris, record.USPID, record.EMFirstDayOfQuarter.GetValueOrDefault().Year,
                        CalendarRoutines.GetQuarterNumber(record.EMFirstDayOfQuarter.GetValueOrDefault()), record.RecordID));

                    //access the document
                    BreezeEcmpsDoc recordLoaded = dbil.CedarDBBreeze.GetECMPSOfficialDocumentRecord(mCedarSiteId, record.RecordID);
                    // A record that cannot be reloaded is reported and skipped, but it still
                    // counts toward progress.
                    if (recordLoaded == null)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0163", "Error loading official data EM document '" + record.Comment + "'.", "Record=" + record.RecordID);
                        success = false;
                    }
                    else
                    {
                        // A null RecordID becomes 0, and the final true argument is passed to the
                        // doc as given. A doc whose FileFormat stays Unknown is treated as a parse
                        // failure and is not stored.
                        var doc = new HistoryEmissionDoc(recordLoaded.RecordID.GetValueOrDefault(), recordLoaded.Comment, recordLoaded.DocContent, true); 
                        if (doc.FileFormat != HistoryDocParser.DocumentFormats.Unknown)
                        {
                            // When two docs have the same key, the first one stays in the
                            // collection; the later one is reported and dropped.
                            if (mEmissionDocs.ContainsKey(doc.Key))
                            {
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0164", "Found duplicate official data EM document '" + recordLoaded.Comment + "'.",
                                    "Record=" + recordLoaded.RecordID, "Key=" + doc.Key);
                                success = false;
                            }
                            else
                            {
                                this.mEmissionDocs.Add(doc.Key, doc);
                            }
                        }
                        else
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0165", "Error parsing official data EM document '" + recordLoaded.Comment + "'", "Record=" + recordLoaded.RecordID);
                            success = false;
                        }
                    }  // if found the record
                    //this one is done
                    docsParsed++;

                    //send a progress message
                    if (ParseFolderProgressChanged != null)
                    {
                        // The percentage is rounded from the records handled so far; for example,
                        // with 3 records the events carry 33, 67 and 100. An empty list never
                        // enters the loop, so no division by zero can happen.
                        ParseFolderProgressChanged(this, new HistoryDocParsedEvent(
                            (int)Math.Round((double)(100 * docsParsed) / totalDocs), record.RecordID.ToString()));
                    }
                }

                // in the loaded folder, make sure that no two docs have the same key

                for (int i = 1; i <= mEmissionDocs.Count - 1; i++)
                {
                    // This second pass compares each stored entry with the one before it in Values
                    // order. A null key compares as "", so two entries with null keys count as a
                    // match.
                    string thisKey = mEmissionDocs.Values[i].Key ?? "";
                    string lastKey = mEmissionDocs.Values[i - 1].Key ?? "";
                    if (thisKey == lastKey)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0166", "Multiple official emission documents exist for the same quarter, ORIS, and unit/stack/pipe ID.",
                            "File1=" + mEmissionDocs.Values[i - 1].RecordId, "File2=" + mEmissionDocs.Values[i].RecordId, "Key=" + mEmissionDocs.Values[i].Key);
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0166-1", "  Doc1='" + mEmissionDocs.Values[i - 1].DocName + "' " + mEmissionDocs.Values[i - 1].RecordId);
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0166-2", "  Doc2='" + mEmissionDocs.Values[i].DocName + "' " + mEmissionDocs.Values[i].RecordId);
                        success = false;
                    }

                }  //for
            }  //end using for dbil

            // This is false if any record failed to load, parse or pass the key checks, even
            // though the good docs were still stored.
            return success;
        }

        /// <summary>
        /// Unlike the EM path, this method parses DocContent straight from the list query without
        /// reloading each record, and it runs no duplicate-key checks.
        /// </summary>
        public bool ParseQADocs()
        {
            bool success = true;

            Main dbil = DbilHelperMethods.GetDbilMain_BreezeDbOnly("BOD-0169", mCedarSiteId, mBreezeDbConnectionString);
            if (dbil == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0170", "Can't access official data QA documents; cannot set up DBIL");
                return false;
            }

            using (dbil)
            {

                //select the QA documents
                IList<BreezeEcmpsDoc> recordList;
                try
                {
                    recordList = dbil.CedarDBBreeze.GetECMPSOfficialDocumentRecords(mCedarSiteId, "QA", true, mOris, mTopLevelUspId);

                }
                catch (Exception ex)
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0153", "Can't access official data QA documents.", ex.Message);
                    return false;
                }

                //get the document data, create objects, add objects to parsed document list
                int totalDocs = recordList.Count;
                int docsParsed = 0;
                foreach (BreezeEcmpsDoc record in recordList)
                {
                    // RecordCreationDate is passed to the QA doc as well; a null RecordID becomes
                    // 0 here too.
                    HistoryQACertDoc doc = new HistoryQACertDoc(record.RecordID.GetValueOrDefault(), record.Comment, record.RecordCreationDate, record.DocContent);
                    if (doc.DocFormat != HistoryDocParser.DocumentFormats.Unknown)
                    {
                        mQACertDocs.Add(doc);
                    }
                    else
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0154", "Error parsing official data document '" + record.Comment + "'.", "Record=" + record.RecordID);
                        success = false;
                    }

                    //this one is done
                    docsParsed++;

                    //send a progress message
                    if (ParseFolderProgressChanged != null)
                    {
                        // Progress is reported the same way as for EM documents, including for
                        // records that failed to parse.
                        ParseFolderProgressChanged(this, new HistoryDocParsedEvent(
                            (int)Math.Round((double)(100 * docsParsed) / totalDocs), record.RecordID.ToString()));
                    }

                }
            }  //end using for dbil

            return success;
        }

    }

}
