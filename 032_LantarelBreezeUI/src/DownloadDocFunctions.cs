/*
 * Fetches the stored documents of one run from a database and writes the chosen kinds as text
 * files into an existing local folder. The public method checks the folder, sets up the database
 * layer with the site ID and connection string, and loads the run with the document kinds the
 * option flags ask for. It then filters each document by its type code and saves each match under
 * a name that does not overwrite an existing file. Failures are reported through the optional
 * message sink and end in a false return.
 */
using C7mDBIL;
using C7mMsgs;
using System;
using System.Collections.Generic;
using System.IO;


namespace Lantarel.Breeze.UI
{
    static class DownloadDocFunctions
    {
        /// <summary>
        /// Returns true even when no document matched. localFiles is never null and holds the paths
        /// written before any failure.
        /// </summary>
        public static bool DownloadOutputFilesFromDb(IRaiseMsg irm, string siteId, string sqlBreezeConnection, Guid breezeRunRecordId, DownloadOutputFilesFromDbOptions options, string destinationFolder, out IList<string> localFiles)
        {
            localFiles = new List<string>();

            try
            {
                if (!Directory.Exists(destinationFolder))
                {
                    if (irm != null) irm.RaiseMsg(MsgTypeEnum.Critical, "Cannot find folder '" + destinationFolder + "' [BUI-0098]");
                    return false;
                }

                Main dbil = new Main();
                dbil.Setup("Lantarel.Breeze.UI.DownloadOutputFilesFromDb");

                if (!dbil.SetupSiteID4(siteId, null, null, null, null, sqlBreezeConnection))
                {
                    if (irm != null) irm.RaiseMsg(MsgTypeEnum.Critical, "Cannot set up database connection [BUI-0099]");
                    return false;
                }


                // The run itself is always requested, and each option flag adds its document kind;
                // with ReportFile and LogFile set the request is Run | ReportFile | LogFile.
                GetBreezeRunOptionsEnum opAll = GetBreezeRunOptionsEnum.Run;

                if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.ReportFile)))
                    opAll |= GetBreezeRunOptionsEnum.ReportFile;

                if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.LogFile)))
                    opAll |= GetBreezeRunOptionsEnum.LogFile;

                if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.DiagnosticDataFiles)))
                    opAll |= GetBreezeRunOptionsEnum.DiagnosticData;

                BreezeRun run = dbil.CedarDBBreeze.GetBreezeRun(siteId, breezeRunRecordId, opAll);

                if (run == null)
                {
                    if (irm != null) irm.RaiseMsg(MsgTypeEnum.Critical, String.Format("Run '{0}' not found. Cannot download file(s). [BUI-0108] ", breezeRunRecordId));
                    return false;
                }


                // Type codes are compared ignoring case, so "em" and "QA" both count as report
                // files.
                foreach (BreezeRunDocument doc in run.DocumentsList)
                {
                    bool match = false;

                    if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.ReportFile)))
                    {
                        if (String.Compare(doc.DocType, "EM", true) == 0 || String.Compare(doc.DocType, "QA", true) == 0)
                        match = true;
                    }

                    if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.LogFile)))
                    {
                        if (String.Compare(doc.DocType, "LOG", true) == 0)
                            match = true;
                    }

                    if (Convert.ToBoolean((options & DownloadOutputFilesFromDbOptions.DiagnosticDataFiles)))
                    {
                        if (String.Compare(doc.DocType, "DIAG", true) == 0)
                            match = true;
                    }

                    if (match)
                    {
                        string fn = GetUniqueFilename(Path.Combine(destinationFolder, doc.DocName));
                        File.WriteAllText(fn, doc.ContentText);
                        localFiles.Add(fn);

                        // Success messages are raised at the Critical level too.
                        if (irm != null) irm.RaiseMsg(MsgTypeEnum.Critical, "Saved '" + fn + "' [BUI-0100]");
                    }
                }

                return true;
            }
            catch (Exception e)
            {
                // Any exception, including a write error partway through the loop, ends here.
                // Files already written stay on disk and in localFiles.
                if (irm != null) irm.RaiseMsg(MsgTypeEnum.Critical, "Cannot download file(s). [BUI-0101] " + e.Message);
                return false;
            }

        }

        /// <summary>
        /// Tries the name as given, then "name (1).ext", "name (2).ext" and so on. For report.txt,
        /// when report.txt and report (1).txt exist, it returns report (2).txt. The existence check
        /// and the later write are separate steps.
        /// </summary>
        private static string GetUniqueFilename(string baseFilename)
        {
            string fn = baseFilename;
            int num = 0;
            while (File.Exists(fn))
            {
                num++;
                string dir = Path.GetDirectoryName(baseFilename);
                string nameNoExt = Path.GetFileNameWithoutExtension(baseFilename);
                string ext = Path.GetExtension(baseFilename);
                fn = Path.Combine(dir, String.Format("{0} ({1}){2}", nameNoExt, num, ext));
            }
            return fn;
        }
    }
}
