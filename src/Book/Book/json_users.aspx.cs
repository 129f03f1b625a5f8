/*
 * Writes every user as JSON in the form {"data":[[username, displayname, email, deptname, deptid,
 * pinyin], ...]}. The query fixes deptid to 0 and pinyin to an empty string for every row. The
 * array order puts email before deptname, which differs from the SELECT's column order.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.Script.Serialization;
using System.Text;

namespace Book.Book
{
    public partial class json_users : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // No filter is applied, so every row of users_users is returned.
            DataSet ds = DBHelper.Instance.ExeDataSet(" select username,displayname,Department as deptname, 0 deptid,email,'' as pinyin from users_users   ");
            Response.Write(DataTableToJson(ds.Tables[0]));
        }
        //DataTable转换成Json格式
        public string DataTableToJson(DataTable tb)
        {
            // With no rows the loop adds nothing and the output is {"data":[]}.
            StringBuilder JsonString = new StringBuilder();
            JsonString.Append("{\"data\":[");
            string jsonStr = "";
            // i counts rows from 1, and only the row where i equals the row count gets no trailing
            // comma. With 3 rows, commas follow rows 1 and 2.
            int i = 1;
            int rows = tb.Rows.Count;
            foreach (DataRow row in tb.Rows)
            {
                if (i == rows)
                {
                    // deptid and pinyin are written without encoding; the query fixes them to 0
                    // and ''.
                    jsonStr = "[\"" + HttpUtility.JavaScriptStringEncode(row["username"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["displayname"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["email"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["deptname"].ToString()) + "\",\"" + row["deptid"] + "\",\"" + row["pinyin"] + "\"]";
                }
                else
                {
                    jsonStr = "[\"" + HttpUtility.JavaScriptStringEncode(row["username"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["displayname"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["email"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(row["deptname"].ToString()) + "\",\"" + row["deptid"] + "\",\"" + row["pinyin"] + "\"],";
                }
                JsonString.Append(jsonStr);
                i++;
            }
            JsonString.Append("]}");
            return JsonString.ToString();
        }
    }
}
