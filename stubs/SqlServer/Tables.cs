// STAND-IN: part of the SQL Server stand-in. The tables: one plain file a table in the data folder,
// <table>.txt, in the host stand-in's style: one row a line, tab-separated Name=Value fields
// (\t \n \r \\ escaped), a field left out when NULL. Dates are written yyyy-MM-ddTHH:mm:ss and read
// in any invariant form; booleans True/False (1/0 read too). The files are read at each call and
// replaced whole when a call changes them, so rows may be added or changed by hand while it runs.

using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    sealed class Row
    {
        readonly Dictionary<string, string> mFields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        readonly List<string> mOrder = new List<string>();

        public IEnumerable<KeyValuePair<string, string>> Fields
        {
            get { return mOrder.Select(name => new KeyValuePair<string, string>(name, mFields[name])); }
        }

        /// <summary>A field's text; Nothing (NULL) when the row does not have it.</summary>
        public string this[string name]
        {
            get { string value; return mFields.TryGetValue(name, out value) ? value : null; }
            set
            {
                if (value == null)
                {
                    if (mFields.Remove(name)) mOrder.RemoveAll(n => string.Equals(n, name, StringComparison.OrdinalIgnoreCase));
                    return;
                }
                if (!mFields.ContainsKey(name)) mOrder.Add(name);
                mFields[name] = value;
            }
        }

        /// <summary>Sets a field from a value of any column type, NULL when value is Nothing.</summary>
        public Row Set(string name, object value)
        {
            if (value is DateTime) this[name] = ((DateTime)value).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
            else this[name] = value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture);
            return this;
        }

        public bool Is(string name, object value)
        {
            return value == null || string.Equals(this[name], Convert.ToString(value, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase);
        }

        public DateTime? Date(string name)
        {
            string text = this[name];
            return string.IsNullOrEmpty(text) ? (DateTime?)null : DateTime.Parse(text, CultureInfo.InvariantCulture);
        }

        public int? Int(string name)
        {
            string text = this[name];
            return string.IsNullOrEmpty(text) ? (int?)null : int.Parse(text, CultureInfo.InvariantCulture);
        }

        public decimal? Decimal(string name)
        {
            string text = this[name];
            return string.IsNullOrEmpty(text) ? (decimal?)null : decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        public bool? Bool(string name)
        {
            string text = this[name];
            if (string.IsNullOrEmpty(text)) return null;
            return text == "1" || string.Equals(text, "true", StringComparison.OrdinalIgnoreCase);
        }

        public Guid? Guid(string name)
        {
            string text = this[name];
            return string.IsNullOrEmpty(text) ? (Guid?)null : System.Guid.Parse(text);
        }
    }

    static class Tables
    {
        public static List<Row> Read(string folder, string table)
        {
            var rows = new List<Row>();
            string file = Path.Combine(folder, table + ".txt");
            if (!File.Exists(file)) return rows;
            foreach (string line in File.ReadAllLines(file))
            {
                if (line.Trim().Length == 0) continue;
                var row = new Row();
                foreach (string field in line.Split('\t'))
                {
                    int cut = field.IndexOf('=');
                    if (cut > 0) row[field.Substring(0, cut)] = Unescape(field.Substring(cut + 1));
                }
                rows.Add(row);
            }
            return rows;
        }

        /// <summary>Writes the table into a new file put in the old one's place, so that a reader sees the
        /// old rows or the new ones, never a file half written.</summary>
        public static void Write(string folder, string table, IEnumerable<Row> rows)
        {
            string file = Path.Combine(folder, table + ".txt"), written = file + ".new";
            File.WriteAllLines(written, rows.Select(row => string.Join("\t", row.Fields.Select(f => f.Key + "=" + Escape(f.Value)))));
            if (File.Exists(file)) File.Replace(written, file, null);
            else File.Move(written, file);
        }

        static string Escape(string text)
        {
            return text.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        static string Unescape(string text)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '\\' && i + 1 < text.Length)
                {
                    char c = text[++i];
                    sb.Append(c == 't' ? '\t' : c == 'r' ? '\r' : c == 'n' ? '\n' : c);
                }
                else sb.Append(text[i]);
            }
            return sb.ToString();
        }
    }
}
