/*
 * Writes a JSON array for a department picker. A fixed "==所有人员==" entry comes first, then one
 * entry per department sorted by name. Each entry has href "#", link "false", and the department
 * name as both text and tags.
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
    public partial class json_dept : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Every department is given pid 1, so the list is flat, with no nesting.
            DataSet ds = DBHelper.Instance.ExeDataSet(" select  id as catid, catname as  foldername, 1 as pid from users_dept order by catname asc   ");
            string str = GetTreeJsonByTable(ds.Tables[0], "catid", "foldername", "pid", "1");
            Response.Write(str);

        }

        public string GetTreeJsonByTable(DataTable tabel, string idCol, string txtCol, string rela, object pId)
        {
            StringBuilder str = new StringBuilder();
            // An empty table returns an empty string, not "[]".
            if (tabel.Rows.Count > 0)
            {
                str.Append("[");

                str.Append("{\"href\":\"#\",\"link\":\"false\",\"text\":\"==所有人员==\",\"tags\":\"==所有人员==\"");
                str.Append("},");
                foreach (DataRow row in tabel.Rows)
                {
                    // Names are escaped with JavaScriptStringEncode, so quotes and backslashes in
                    // a name cannot break the JSON string.
                    str.Append("{\"href\":\"#\",\"link\":\"false\",\"text\":\"" + HttpUtility.JavaScriptStringEncode(row[txtCol].ToString()) + "\",\"tags\":\"" + HttpUtility.JavaScriptStringEncode(row[txtCol].ToString()) + "\"");
                    str.Append("},");
                }
                // The last character is always the comma after an entry, since the fixed entry is
                // written whenever the table has rows.
                str = str.Remove(str.Length - 1, 1);//去掉最后一个","
                str.Append("]");
            }
            return str.ToString();
        }


    }
}
