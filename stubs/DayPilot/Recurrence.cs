// Stand-in for the DayPilot recurrence classes: encodes, decodes and expands the repeat rules kept in book_booklist.rec.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Web.Script.Serialization;

namespace DayPilot.Web.Ui.Recurrence
{
    /// <summary>
    /// A repeat rule. Stored text: "FREQ=WEEKLY;INTERVAL=1;DAYS=1,3;COUNT=5;UNTIL=2030-12-31" (DAYS: 0 = Sunday;
    /// COUNT and UNTIL optional), a modified occurrence: "EXCEPTION=12;START=2030-01-07T09:00:00", no repeat: null.
    /// The page's editor exchanges {"repeat":"weekly","interval":1,"days":[1,3],"count":5,"until":"2030-12-31"},
    /// repeat being none, daily, weekly, monthly, annual or exception.
    /// </summary>
    public class RecurrenceRule
    {
        private static readonly string[] Names = { "none", "daily", "weekly", "monthly", "annual", "exception" };
        private const int Weekly = 2, Monthly = 3, Annual = 4, Modified = 5;

        private int _repeat;
        private int _interval = 1;
        private readonly List<int> _days = new List<int>();
        private int _count;
        private DateTime? _until;
        internal string MasterId;
        internal DateTime Start;

        public static RecurrenceRule NoRepeat
        {
            get { return new RecurrenceRule(); }
        }

        public static RecurrenceRule Exception
        {
            get { return new RecurrenceRule { _repeat = Modified }; }
        }

        internal bool IsException
        {
            get { return _repeat == Modified; }
        }

        internal bool Repeats
        {
            get { return _repeat > 0 && _repeat < Modified; }
        }

        public static string EncodeExceptionModified(string masterId, DateTime occurrenceStart)
        {
            return "EXCEPTION=" + masterId + ";START=" + occurrenceStart.ToString("s", CultureInfo.InvariantCulture);
        }

        public string Encode()
        {
            if (_repeat == 0)
                return null;
            if (IsException)
                return EncodeExceptionModified(MasterId, Start);
            string text = "FREQ=" + Names[_repeat].ToUpperInvariant() + ";INTERVAL=" + _interval;
            if (_days.Count > 0)
                text += ";DAYS=" + string.Join(",", _days);
            if (_count > 0)
                text += ";COUNT=" + _count;
            if (_until.HasValue)
                text += ";UNTIL=" + _until.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
            return text;
        }

        public static RecurrenceRule Decode(string text)
        {
            RecurrenceRule rule = new RecurrenceRule();
            foreach (string part in (text ?? "").Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq < 0)
                    continue;
                string value = part.Substring(eq + 1);
                switch (part.Substring(0, eq))
                {
                    case "FREQ": rule._repeat = Math.Max(0, Array.IndexOf(Names, value.ToLowerInvariant())); break;
                    case "INTERVAL": rule._interval = Math.Max(1, int.Parse(value)); break;
                    case "DAYS": foreach (string d in value.Split(',')) rule._days.Add(int.Parse(d)); break;
                    case "COUNT": rule._count = int.Parse(value); break;
                    case "UNTIL": rule._until = DateTime.ParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture); break;
                    case "EXCEPTION": rule._repeat = Modified; rule.MasterId = value; break;
                    case "START": rule.Start = DateTime.ParseExact(value, "s", CultureInfo.InvariantCulture); break;
                }
            }
            return rule;
        }

        /// <summary>Reads the editor's JSON; an exception rule marks the occurrence at start of the series id.</summary>
        public static RecurrenceRule FromJson(string id, DateTime start, string json)
        {
            RecurrenceRule rule = new RecurrenceRule { MasterId = id, Start = start };
            Dictionary<string, object> o = string.IsNullOrEmpty(json) ? null : new JavaScriptSerializer().DeserializeObject(json) as Dictionary<string, object>;
            if (o == null)
                return rule;
            object value;
            if (o.TryGetValue("repeat", out value))
                rule._repeat = Math.Max(0, Array.IndexOf(Names, Convert.ToString(value)));
            if (o.TryGetValue("interval", out value) && value != null)
                rule._interval = Math.Max(1, Convert.ToInt32(value));
            if (o.TryGetValue("days", out value) && value is object[])
                foreach (object d in (object[])value)
                    rule._days.Add(Convert.ToInt32(d));
            if (o.TryGetValue("count", out value) && value != null)
                rule._count = Convert.ToInt32(value);
            if (o.TryGetValue("until", out value) && !string.IsNullOrEmpty(value as string))
                rule._until = DateTime.Parse((string)value, CultureInfo.InvariantCulture).Date;
            return rule;
        }

        public string ToJson()
        {
            Dictionary<string, object> o = new Dictionary<string, object>();
            o["repeat"] = Names[_repeat];
            o["interval"] = _interval;
            o["days"] = _days;
            if (_count > 0)
                o["count"] = _count;
            if (_until.HasValue)
                o["until"] = _until.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
            return new JavaScriptSerializer().Serialize(o);
        }

        /// <summary>The starts of the series that begins at start, in order, up to (not including) to.</summary>
        internal IEnumerable<DateTime> Occurrences(DateTime start, DateTime to)
        {
            DateTime weekStart = start.Date.AddDays(-(int)start.DayOfWeek) + start.TimeOfDay;
            int n = 0;
            for (int k = 0; ; k += _interval)
            {
                DateTime b = _repeat == Weekly ? weekStart.AddDays(7 * k) : _repeat == Monthly ? start.AddMonths(k)
                    : _repeat == Annual ? start.AddYears(k) : start.AddDays(k);
                if (b >= to)
                    yield break;
                for (int d = 0; d < (_repeat == Weekly ? 7 : 1); d++)
                {
                    DateTime s = b.AddDays(d);
                    if (_repeat == Weekly && (_days.Count == 0 ? d != (int)start.DayOfWeek : !_days.Contains(d)))
                        continue;
                    if (s < start || s.Day != start.Day && (_repeat == Monthly || _repeat == Annual))
                        continue;
                    if (s >= to || _count > 0 && n >= _count || _until.HasValue && s.Date > _until.Value)
                        yield break;
                    n++;
                    yield return s;
                }
            }
        }
    }

    public static class RecurrenceExpander
    {
        /// <summary>
        /// The rows that take place in [from, to): single rows and modified occurrences as they are, and one row for
        /// each occurrence of a repeating row (its times moved) unless a modified occurrence replaces it.
        /// masterIdField is added and holds the series' id for occurrences and modified occurrences.
        /// </summary>
        public static DataTable Expand(DataTable table, string recField, string startField, string endField, string idField, string masterIdField, DateTime from, DateTime to)
        {
            DataTable result = table.Clone();
            if (!result.Columns.Contains(masterIdField))
                result.Columns.Add(masterIdField, table.Columns[idField].DataType);
            HashSet<string> replaced = new HashSet<string>();
            foreach (DataRow row in table.Rows)
            {
                RecurrenceRule rule = RecurrenceRule.Decode(Convert.ToString(row[recField]));
                if (rule.IsException)
                    replaced.Add(rule.MasterId + "|" + rule.Start.ToString("s"));
            }
            foreach (DataRow row in table.Rows)
            {
                RecurrenceRule rule = RecurrenceRule.Decode(Convert.ToString(row[recField]));
                DateTime start = Convert.ToDateTime(row[startField]);
                TimeSpan length = Convert.ToDateTime(row[endField]) - start;
                if (!rule.Repeats)
                {
                    Add(result, row, start, length, rule.IsException ? (object)rule.MasterId : DBNull.Value, startField, endField, masterIdField, from, to);
                    continue;
                }
                string id = Convert.ToString(row[idField]);
                foreach (DateTime s in rule.Occurrences(start, to))
                    if (!replaced.Contains(id + "|" + s.ToString("s")))
                        Add(result, row, s, length, row[idField], startField, endField, masterIdField, from, to);
            }
            return result;
        }

        private static void Add(DataTable result, DataRow row, DateTime start, TimeSpan length, object masterId, string startField, string endField, string masterIdField, DateTime from, DateTime to)
        {
            if (start >= to || start + length <= from)
                return;
            result.ImportRow(row);
            DataRow added = result.Rows[result.Rows.Count - 1];
            added[startField] = start;
            added[endField] = start + length;
            added[masterIdField] = masterId;
        }
    }
}
