/*
 * Carries the progress data for ParseFolderProgressChanged: a rounded percentage of records
 * handled and the record ID text, which ToString returns.
 */
using System;

namespace Lantarel.Breeze.OfficialData
{
   

    public class HistoryDocParsedEvent:EventArgs
    {
        public int PercentDone;
        public string FileParsed;

        public HistoryDocParsedEvent(int percentage, string filename)
        {
            this.PercentDone = percentage;
            this.FileParsed = filename;
        }

        public override string ToString()
        {
            return this.FileParsed;
        }
    }
}
