// STAND-IN: part of the SQL Server stand-in. The stored procedures that the C6 programs call (020's
// database layer for 012/036 through 034, 037, 046, and 033's short-term data count), with the
// parameters the callers send and the columns their readers read, each working on the table files
// (see Tables.cs). A NULL filter parameter matches every row. What belongs to the server itself is
// answered plainly from files: backup state (backupstatus.txt, "no backup in progress" when the
// database has no row) and the redundant-pair sync, which needs the partner server's data that the
// stand-in does not have: compare and merge each return the result code of their row in sync.txt
// (676171, success, when none) and add a row to the sync log that csp_GetSyncLogEntries hands out.
//
// Tables (columns):
//   config, userconfig   RecordID, SiteID, ConfigClass, XValue (the record's XML; C6IODEVICE,
//                        C6IOCHANNEL, C5LOOKUP items <ItemName/><Value/><Description/>)
//   messages             RecordID, SiteID, MsgClass, MsgXValue, Source, Destination, State,
//                        ResponseXValue, ResponseValue, RecordSource, RecordCreationTime
//   currentio            RecordID, SiteID, IOID, TStamp, NValue, XValue
//   currenthealth        SiteID, ItemName, AffectsSiteHealth, IsOk, ItemValue, Timeout (s, 0 = never
//                        expires), TStamp
//   alarms               RecordID, SiteID, Category, Severity, AlarmMsg, ActiveDate, InactiveDate,
//                        XValue, AlarmGroup, AlarmSource, CreatedBy, DasMsg
//   qatests              RecordID, SiteID, TagID, SourceTagID, Parameter, SpanScale, TestType,
//                        QAStartDate, QAEndDate, Result, XValue
//   datapointsst         SiteID, TagID, IntervalType (e.g. 1m), StartDate, NValue, XValue
//   ioauditgroups        RecordID, SiteID, TStamp, XValue;  ioauditdata  AuditGroupID, SiteID, IOID,
//                        TStamp, NValue, XValue
//   backupstatus         Database, State (1 idle, 2 backup in progress), Description, PermissionOk
//   sync                 Procedure, Result;  synclog  SeqID, TStamp, Process, JobID, ProcID, JobTime,
//                        TimeDelta, Severity, LogEntry, Returned

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace SqlServerStandIn
{
    /// <summary>A procedure call: its parameters by name, the connection's database and the output values.</summary>
    sealed class Call
    {
        readonly Dictionary<string, object> mArgs = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public readonly string Database;
        public readonly Dictionary<string, object> Outputs = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public Call(IEnumerable<Param> parameters, string database)
        {
            foreach (Param p in parameters) mArgs[p.Name] = p.Value;
            Database = database;
        }

        public object this[string name]
        {
            get { object value; return mArgs.TryGetValue(name, out value) ? value : null; }
        }

        public string Text(string name) { object v = this[name]; return v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture); }
        public bool Flag(string name) { object v = this[name]; return v != null && Convert.ToBoolean(v); }
        public int? Int(string name) { object v = this[name]; return v == null ? (int?)null : Convert.ToInt32(v); }
        public DateTime? Date(string name) { return (DateTime?)this[name]; }
        public Guid? Guid(string name) { return (Guid?)this[name]; }
    }

    sealed class Procedures
    {
        const int SyncSuccess = 676171;
        static readonly ResultSet[] None = new ResultSet[0];
        static readonly object[] MessageColumns = { "RecordID", ColType.Guid, "SiteID", ColType.Text, "MsgClass", ColType.Text,
            "MsgXValue", ColType.Text, "Source", ColType.Text, "Destination", ColType.Text, "State", ColType.Text,
            "ResponseXValue", ColType.Text, "ResponseValue", ColType.Text, "RecordSource", ColType.Text, "RecordCreationTime", ColType.DateTime };

        readonly string mFolder;
        readonly object mLock = new object();
        readonly Dictionary<string, Func<Call, IEnumerable<ResultSet>>> mProcedures;

        public Procedures(string folder)
        {
            mFolder = folder;
            mProcedures = new Dictionary<string, Func<Call, IEnumerable<ResultSet>>>(StringComparer.OrdinalIgnoreCase)
            {
                { "csp_GetConfigData", c => GetConfigData("config", c) },
                { "csp_GetUserConfigData", c => GetConfigData("userconfig", c) },
                { "csp_GetConfigLookup", c => GetLookup("config", c) },
                { "csp_GetUserConfigLookup3", c => GetLookup("userconfig", c) },
                { "csp_UpdateUserConfigEntry", c => UpdateConfigEntry("userconfig", c) },
                { "csp_InsertMessage", InsertMessage },
                { "csp_GetNewMessagesAndSetStateR4", GetNewMessages },
                { "csp_UpdateMessage", UpdateMessage },
                { "csp_GetMessageR3", c => new[] { Messages(Read("messages").Where(r => r.Guid("RecordID") == c.Guid("@recordID"))) } },
                { "csp_DeleteOldMessagesR3", DeleteOldMessages },
                { "csp_UpdateCurrentIOMultipleR2", UpdateCurrentIO },
                { "csp_GetCurrentIO2", GetCurrentIO },
                { "csp_UpdateCurrentHealthMultiple", UpdateCurrentHealth },
                { "csp_GetCurrentHealth_Basic", GetCurrentHealth },
                { "csp_InsertAlarm", InsertAlarm },
                { "csp_InactivateAlarm", InactivateAlarm },
                { "csp_GetQATestsAsXml", GetQATestsAsXml },
                { "csp_GetDataPointsSTCountByTag", GetDataPointsSTCount },
                { "csp_InsertNewIOAuditGroupST", InsertIOAuditGroup },
                { "csp_InsertIOAuditDataMultipleSTR2", InsertIOAuditData },
                { "csp_GetDBBackupStatus", GetBackupStatus },
                { "csp_GetSyncLogEntries", GetSyncLogEntries },
                { "csp_SyncSiteData_CompareMaster", c => Sync("csp_SyncSiteData_CompareMaster", c) },
                { "csp_SyncSiteData_MergeMaster", c => Sync("csp_SyncSiteData_MergeMaster", c) },
            };
        }

        public List<ResultSet> Run(string name, Call call)
        {
            Func<Call, IEnumerable<ResultSet>> procedure;
            string bare = name.Replace("[", "").Replace("]", "");
            if (bare.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase)) bare = bare.Substring(4);
            if (!mProcedures.TryGetValue(bare, out procedure))
                throw new SqlError(2812, string.Format("Could not find stored procedure '{0}'.", name));
            lock (mLock)
                return procedure(call).ToList();
        }

        List<Row> Read(string table) { return Tables.Read(mFolder, table); }
        void Write(string table, IEnumerable<Row> rows) { Tables.Write(mFolder, table, rows); }

        static ResultSet One(string column, ColType type, object value) { return new ResultSet(column, type).Add(value); }

        /// <summary>The top-level elements of an XML fragment.</summary>
        static IEnumerable<XElement> Elements(string xml)
        {
            if (string.IsNullOrEmpty(xml)) return new XElement[0];
            if (xml.StartsWith("<?xml")) xml = xml.Substring(xml.IndexOf("?>") + 2);
            return XElement.Parse("<root>" + xml + "</root>").Elements();
        }

        /// <summary>The text of the first element of that name in an XML fragment; Nothing when none.</summary>
        static string NodeText(string xml, string name)
        {
            try
            {
                XElement e = Elements(xml).SelectMany(x => x.DescendantsAndSelf()).FirstOrDefault(x => string.Equals(x.Name.LocalName, name, StringComparison.OrdinalIgnoreCase));
                return e == null ? null : e.Value;
            }
            catch (XmlException) { return null; }
        }

        static string Attr(XElement e, string name) { XAttribute a = e.Attribute(name); return a == null ? null : a.Value; }

        /// <summary>Numbers in numeric order, before texts in text order.</summary>
        static int CompareValues(string a, string b)
        {
            decimal x, y;
            bool ax = decimal.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, out x), bx = decimal.TryParse(b, NumberStyles.Float, CultureInfo.InvariantCulture, out y);
            if (ax && bx) return x.CompareTo(y);
            if (ax != bx) return ax ? -1 : 1;
            return string.Compare(a, b, StringComparison.OrdinalIgnoreCase);
        }

        // ---- Config and UserConfig ------------------------------------------------------------

        /// <summary>The records of a config class, ordered by their record ID node (@knownRootNodeName).</summary>
        IEnumerable<ResultSet> GetConfigData(string table, Call c)
        {
            List<Row> rows = Read(table).Where(r => r.Is("SiteID", c.Text("@siteID")) && r.Is("ConfigClass", c.Text("@configClass"))).ToList();
            string node = c.Text("@knownRootNodeName");
            if (node != null) rows.Sort((a, b) => CompareValues(NodeText(a["XValue"], node), NodeText(b["XValue"], node)));
            var set = new ResultSet("XValue", ColType.Text, "RecordID", ColType.Guid);
            foreach (Row r in rows) set.Add(r["XValue"], r.Guid("RecordID"));
            return new[] { set };
        }

        /// <summary>The lookup items of a config class (one item when @itemName is given).</summary>
        IEnumerable<ResultSet> GetLookup(string table, Call c)
        {
            var set = new ResultSet("RecordID", ColType.Guid, "ItemName", ColType.Text, "ItemValue", ColType.Text, "ItemDescription", ColType.Text);
            foreach (Row r in Read(table).Where(r => r.Is("SiteID", c.Text("@siteID")) && r.Is("ConfigClass", c.Text("@configClass"))))
            {
                string name = NodeText(r["XValue"], "ItemName");
                if (c.Text("@itemName") == null || string.Equals(name, c.Text("@itemName"), StringComparison.OrdinalIgnoreCase))
                    set.Add(r.Guid("RecordID"), name, NodeText(r["XValue"], "Value"), NodeText(r["XValue"], "Description"));
            }
            return new[] { set };
        }

        /// <summary>Updates the record @recordID (when @overwriteExistingValue) or adds it; returns its ID.</summary>
        IEnumerable<ResultSet> UpdateConfigEntry(string table, Call c)
        {
            List<Row> rows = Read(table);
            Guid? id = c.Guid("@recordID");
            Row row = id == null ? null : rows.FirstOrDefault(r => r.Guid("RecordID") == id);
            bool isNew = row == null;
            if (isNew) rows.Add(row = new Row().Set("RecordID", id ?? Guid.NewGuid()));
            if (isNew || c.Flag("@overwriteExistingValue"))
                row.Set("SiteID", c.Text("@siteID")).Set("ConfigClass", c.Text("@configClass")).Set("XValue", c.Text("@xValue"));
            Write(table, rows);
            return new[] { One("RecordID", ColType.Guid, row.Guid("RecordID")) };
        }

        // ---- Messages ----------------------------------------------------------------------------

        static ResultSet Messages(IEnumerable<Row> rows)
        {
            var set = new ResultSet(MessageColumns);
            foreach (Row r in rows)
                set.Add(r.Guid("RecordID"), r["SiteID"], r["MsgClass"], r["MsgXValue"], r["Source"], r["Destination"], r["State"],
                        r["ResponseXValue"], r["ResponseValue"], r["RecordSource"], r.Date("RecordCreationTime"));
            return set;
        }

        IEnumerable<ResultSet> InsertMessage(Call c)
        {
            List<Row> rows = Read("messages");
            Row row = new Row().Set("RecordID", Guid.NewGuid()).Set("SiteID", c.Text("@siteID")).Set("MsgClass", c.Text("@msgClass"))
                .Set("MsgXValue", c.Text("@msgXValue")).Set("Source", c.Text("@source")).Set("Destination", c.Text("@destination"))
                .Set("State", c.Text("@state")).Set("RecordSource", c.Text("@recordSource")).Set("RecordCreationTime", DateTime.Now);
            rows.Add(row);
            Write("messages", rows);
            return new[] { One("RecordID", ColType.Guid, row.Guid("RecordID")) };
        }

        /// <summary>The new messages (State NULL) of a class, oldest first; their State becomes @newState when given.</summary>
        IEnumerable<ResultSet> GetNewMessages(Call c)
        {
            List<Row> rows = Read("messages");
            IEnumerable<Row> found = rows.Where(r => string.IsNullOrEmpty(r["State"]) && r.Is("SiteID", c.Text("@siteID")) && r.Is("MsgClass", c.Text("@msgClass")) &&
                                                     r.Is("Source", c.Text("@source")) && r.Is("Destination", c.Text("@destination")))
                                         .OrderBy(r => r.Date("RecordCreationTime") ?? DateTime.MinValue);
            if (c.Int("@topCount") > 0) found = found.Take(c.Int("@topCount").Value);
            List<Row> list = found.ToList();
            ResultSet set = Messages(list);
            if (c.Text("@newState") != null && list.Count > 0)
            {
                foreach (Row r in list) r["State"] = c.Text("@newState");
                Write("messages", rows);
            }
            return new[] { set };
        }

        IEnumerable<ResultSet> UpdateMessage(Call c)
        {
            List<Row> rows = Read("messages");
            foreach (Row r in rows.Where(r => r.Guid("RecordID") == c.Guid("@recordID")))
            {
                if (c.Flag("@updateState")) r["State"] = c.Text("@state");
                if (c.Flag("@updateResponse")) r["ResponseXValue"] = c.Text("@xResponse");
            }
            Write("messages", rows);
            return None;
        }

        /// <summary>Deletes a class's messages created before @earliestDateToKeep, those still without a State
        /// only when @deleteRecordsWithNullState; returns how many.</summary>
        IEnumerable<ResultSet> DeleteOldMessages(Call c)
        {
            List<Row> rows = Read("messages");
            int deleted = rows.RemoveAll(r => r.Is("SiteID", c.Text("@siteID")) && r.Is("MsgClass", c.Text("@msgClass")) &&
                                              r.Date("RecordCreationTime") < c.Date("@earliestDateToKeep") &&
                                              (!string.IsNullOrEmpty(r["State"]) || c.Flag("@deleteRecordsWithNullState")));
            if (deleted > 0) Write("messages", rows);
            return new[] { One("Deleted", ColType.Int, deleted) };
        }

        // ---- CurrentIO and CurrentHealth ---------------------------------------------------------

        /// <summary>Writes each element of an XML list into the row of its key (attribute keyAttribute, column
        /// keyColumn) of the site, adding the rows not there yet.</summary>
        void WriteElements(string table, Call c, string xmlParameter, string keyColumn, string keyAttribute, Action<Row, XElement> fill)
        {
            List<Row> rows = Read(table);
            string site = c.Text("@siteID");
            foreach (XElement e in Elements(c.Text(xmlParameter)))
            {
                string key = Attr(e, keyAttribute);
                Row row = rows.FirstOrDefault(r => r.Is("SiteID", site) && r.Is(keyColumn, key));
                if (row == null) rows.Add(row = new Row().Set("SiteID", site).Set(keyColumn, key));
                fill(row, e);
            }
            Write(table, rows);
        }

        /// <summary>Writes each IO / IOX element (id, tstamp, nvalue, xvalue) of @xNewIO into its IOID's row.</summary>
        IEnumerable<ResultSet> UpdateCurrentIO(Call c)
        {
            WriteElements("currentio", c, "@xNewIO", "IOID", "id", (row, e) =>
            {
                if (row["RecordID"] == null) row.Set("RecordID", Guid.NewGuid());
                row.Set("TStamp", Attr(e, "tstamp") == null ? DateTime.Now : DateTime.Parse(Attr(e, "tstamp"), CultureInfo.InvariantCulture));
                row["NValue"] = Attr(e, "nvalue");
                row["XValue"] = Attr(e, "xvalue");
            });
            return None;
        }

        /// <summary>The CurrentIO rows stamped at or after @earliestDate, of the IOIDs in @ioIDs (comma-separated) when given.</summary>
        IEnumerable<ResultSet> GetCurrentIO(Call c)
        {
            string[] ids = c.Text("@ioIDs") == null ? null : c.Text("@ioIDs").Split(',').Select(s => s.Trim()).ToArray();
            var set = new ResultSet("RecordID", ColType.Guid, "SiteID", ColType.Text, "IOID", ColType.Text, "TStamp", ColType.DateTime, "NValue", ColType.Decimal, "XValue", ColType.Text);
            foreach (Row r in Read("currentio").Where(r => r.Is("SiteID", c.Text("@siteID")) && !(r.Date("TStamp") < c.Date("@earliestDate")) &&
                                                            (ids == null || ids.Contains(r["IOID"], StringComparer.OrdinalIgnoreCase))))
                set.Add(c.Flag("@returnRecordIDs") ? r.Guid("RecordID") : null, r["SiteID"], r["IOID"], r.Date("TStamp"), r.Decimal("NValue"), r["XValue"]);
            return new[] { set };
        }

        /// <summary>Writes each Health element (name, ash, ok, value, timeout) of @xData into its item's row.</summary>
        IEnumerable<ResultSet> UpdateCurrentHealth(Call c)
        {
            WriteElements("currenthealth", c, "@xData", "ItemName", "name", (row, e) =>
                row.Set("AffectsSiteHealth", Attr(e, "ash") == "1").Set("IsOk", Attr(e, "ok") == null ? (object)null : Attr(e, "ok") == "1")
                   .Set("ItemValue", Attr(e, "value")).Set("Timeout", Attr(e, "timeout") ?? "0").Set("TStamp", DateTime.Now));
            return None;
        }

        /// <summary>A site's health items, expired when older than their timeout; @clock is the server's time.</summary>
        IEnumerable<ResultSet> GetCurrentHealth(Call c)
        {
            DateTime now = DateTime.Now;
            var set = new ResultSet("ItemName", ColType.Text, "IsOk", ColType.Bit, "ItemValue", ColType.Text, "IsExpired", ColType.Bit, "AffectsSiteHealth", ColType.Bit);
            foreach (Row r in Read("currenthealth").Where(r => r.Is("SiteID", c.Text("@siteID"))))
            {
                int timeout = r.Int("Timeout") ?? 0;
                set.Add(r["ItemName"], r.Bool("IsOk"), r["ItemValue"], timeout > 0 && r.Date("TStamp") < now.AddSeconds(-timeout), r.Bool("AffectsSiteHealth") ?? false);
            }
            c.Outputs["@clock"] = now;
            return new[] { set };
        }

        // ---- Alarms ------------------------------------------------------------------------------

        IEnumerable<ResultSet> InsertAlarm(Call c)
        {
            List<Row> rows = Read("alarms");
            var row = new Row().Set("RecordID", Guid.NewGuid());
            foreach (string name in new[] { "SiteID", "Category", "Severity", "AlarmMsg", "ActiveDate", "InactiveDate", "XValue", "AlarmGroup", "AlarmSource", "CreatedBy" })
                row.Set(name, c["@" + name]);
            rows.Add(row);
            Write("alarms", rows);
            return new[] { One("RecordID", ColType.Guid, row.Guid("RecordID")) };
        }

        IEnumerable<ResultSet> InactivateAlarm(Call c)
        {
            List<Row> rows = Read("alarms");
            foreach (Row r in rows.Where(r => r.Guid("RecordID") == c.Guid("@recordID")))
                r.Set("InactiveDate", c.Date("@inactiveDate") ?? DateTime.Now).Set("DasMsg", c.Text("@dasMsg") ?? r["DasMsg"]);
            Write("alarms", rows);
            return None;
        }

        // ---- Data and short-term data ----------------------------------------------------------

        /// <summary>One QARecord XML fragment per QA test that took place between @firstDate and @lastDate and
        /// matches the other filters (@testTypes: a comma- or semicolon-separated list).</summary>
        IEnumerable<ResultSet> GetQATestsAsXml(Call c)
        {
            string[] types = c.Text("@testTypes") == null ? null : c.Text("@testTypes").Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).ToArray();
            DateTime? first = c.Date("@firstDate"), last = c.Date("@lastDate");
            var set = new ResultSet("QARecord", ColType.Text);
            foreach (Row r in Read("qatests"))
            {
                DateTime? start = r.Date("QAStartDate"), end = r.Date("QAEndDate") ?? start;
                if (!(r.Is("SiteID", c.Text("@siteID")) && r.Is("TagID", c.Int("@tagID")) && r.Is("SourceTagID", c.Int("@sourceTagID")) &&
                      r.Is("Parameter", c.Text("@parameter")) && r.Is("SpanScale", c.Text("@spanScale")) && r.Is("Result", c.Text("@result")) &&
                      (types == null || types.Contains(r["TestType"], StringComparer.OrdinalIgnoreCase)) &&
                      !(last != null && !(start < last.Value.Date.AddDays(1))) && !(first != null && !(end >= first.Value.Date))))
                    continue;
                var record = new XElement("QARecord");
                foreach (KeyValuePair<string, string> f in r.Fields)
                {
                    if (!string.Equals(f.Key, "XValue", StringComparison.OrdinalIgnoreCase)) record.Add(new XElement(f.Key, f.Value));
                    else
                        try { record.Add(new XElement("XValue", Elements(f.Value))); }
                        catch (XmlException) { record.Add(new XElement("XValue", f.Value)); }
                }
                set.Add(record.ToString(SaveOptions.DisableFormatting));
            }
            return new[] { set };
        }

        /// <summary>The number of DataPointsST rows per tag and interval type with StartDate from @firstDate to @lastDate.</summary>
        IEnumerable<ResultSet> GetDataPointsSTCount(Call c)
        {
            var set = new ResultSet("SiteID", ColType.Text, "TagID", ColType.Int, "IntervalType", ColType.Text, "RecordCount", ColType.Int);
            foreach (var g in Read("datapointsst").Where(r => r.Is("SiteID", c.Text("@siteID")) && !(r.Date("StartDate") < c.Date("@firstDate")) && !(r.Date("StartDate") > c.Date("@lastDate")))
                                                 .GroupBy(r => new { Tag = r.Int("TagID"), Interval = r["IntervalType"] }).OrderBy(g => g.Key.Tag))
                set.Add(g.First()["SiteID"], g.Key.Tag, g.Key.Interval, g.Count());
            return new[] { set };
        }

        IEnumerable<ResultSet> InsertIOAuditGroup(Call c)
        {
            List<Row> rows = Read("ioauditgroups");
            Row row = new Row().Set("RecordID", Guid.NewGuid()).Set("SiteID", c.Text("@siteID")).Set("TStamp", c.Date("@tstamp") ?? DateTime.Now).Set("XValue", c.Text("@xValue"));
            rows.Add(row);
            Write("ioauditgroups", rows);
            return new[] { One("RecordID", ColType.Guid, row.Guid("RecordID")) };
        }

        /// <summary>One audit data row per IO / IOX element (id, nvalue, xvalue) of @xIOData.</summary>
        IEnumerable<ResultSet> InsertIOAuditData(Call c)
        {
            List<Row> rows = Read("ioauditdata");
            DateTime stamp = c.Date("@tstamp") ?? DateTime.Now;
            foreach (XElement e in Elements(c.Text("@xIOData")))
                rows.Add(new Row().Set("AuditGroupID", c.Guid("@auditGroupID")).Set("SiteID", c.Text("@siteID")).Set("IOID", Attr(e, "id"))
                                  .Set("TStamp", stamp).Set("NValue", Attr(e, "nvalue")).Set("XValue", Attr(e, "xvalue")));
            Write("ioauditdata", rows);
            return None;
        }

        // ---- The server's own state ------------------------------------------------------------

        /// <summary>The backup state of the connection's database: its backupstatus row, else idle.</summary>
        IEnumerable<ResultSet> GetBackupStatus(Call c)
        {
            Row row = Read("backupstatus").FirstOrDefault(r => r.Is("Database", c.Database));
            var set = new ResultSet("BackupState", ColType.Int, "Description", ColType.Text, "PermissionOk", ColType.Int);
            if (row == null) set.Add(1, null, 1);
            else set.Add(row.Int("State") ?? 1, row["Description"], row.Bool("PermissionOk") == false ? 0 : 1);
            return new[] { set };
        }

        /// <summary>The sync log rows not handed out before.</summary>
        IEnumerable<ResultSet> GetSyncLogEntries(Call c)
        {
            List<Row> rows = Read("synclog");
            var set = new ResultSet("SeqID", ColType.Int, "TStamp", ColType.Text, "Process", ColType.Text, "JobID", ColType.Text, "ProcID", ColType.Text,
                                    "JobTime", ColType.Text, "TimeDelta", ColType.Text, "Severity", ColType.Text, "LogEntry", ColType.Text);
            foreach (Row r in rows.Where(r => r.Bool("Returned") != true))
            {
                set.Add(r.Int("SeqID"), r["TStamp"], r["Process"], r["JobID"], r["ProcID"], r["JobTime"], r["TimeDelta"], r["Severity"] ?? "", r["LogEntry"]);
                r.Set("Returned", true);
            }
            Write("synclog", rows);
            return new[] { set };
        }

        /// <summary>A redundant-pair sync operation: the result code of its sync row (success when none), logged.</summary>
        IEnumerable<ResultSet> Sync(string procedure, Call c)
        {
            Row answer = Read("sync").FirstOrDefault(r => r.Is("Procedure", procedure));
            int result = answer == null ? SyncSuccess : answer.Int("Result") ?? SyncSuccess;
            List<Row> log = Read("synclog");
            log.Add(new Row().Set("SeqID", log.Select(r => r.Int("SeqID") ?? 0).DefaultIfEmpty(0).Max() + 1)
                .Set("TStamp", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)).Set("Process", "Sync")
                .Set("JobID", Guid.NewGuid()).Set("ProcID", procedure).Set("JobTime", "00:00:00").Set("TimeDelta", "0")
                .Set("Severity", result == SyncSuccess ? "Info" : "Error")
                .Set("LogEntry", string.Format("Site {0}: result {1} (stand-in: no partner server's data compared or merged)", c.Text("@siteID"), result)));
            Write("synclog", log);
            return new[] { One("Result", ColType.Int, result) };
        }
    }
}
