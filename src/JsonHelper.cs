/*
 * A DataTable becomes a list of dictionaries keyed by column name, which JavaScriptSerializer
 * turns into a JSON array.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;

public class JsonHelper
{
    /// <summary>
    /// JSON array with one object for each row ("" for no rows); dates as "yyyy-MM-dd HH:mm:ss".
    /// </summary>
    public static string DataTableToJson(DataTable dt)
    {
        // An empty table gives "" rather than "[]", so callers must handle both.
        if (dt.Rows.Count == 0)
        {
            return "";
        }
        List<Dictionary<string, object>> rows = new List<Dictionary<string, object>>();
        foreach (DataRow dr in dt.Rows)
        {
            Dictionary<string, object> row = new Dictionary<string, object>();
            foreach (DataColumn dc in dt.Columns)
            {
                object o = dr[dc];
                if (o is DateTime)
                {
                    // Dates are turned into text first, so the serializer does not write its own
                    // date form.
                    o = ((DateTime)o).ToString("yyyy-MM-dd HH:mm:ss");
                }
                // DBNull becomes null, written as JSON null.
                row[dc.ColumnName] = o == DBNull.Value ? null : o;
            }
            rows.Add(row);
        }
        JavaScriptSerializer js = new JavaScriptSerializer();
        // This lifts the serializer's default length limit, so large tables do not throw.
        js.MaxJsonLength = int.MaxValue;
        return js.Serialize(rows);
    }
}
