/*
 * Writes every user in users_users, sorted by username, as
 * {"data":[["username","displayname","deptname"],...]}. DataTableToJson builds the text by hand
 * and escapes each value with HttpUtility.JavaScriptStringEncode.
 */
namespace Book.m
{
	using global::Book.BLL;
	using System;
	using System.CodeDom.Compiler;
	using System.Data;
	using System.Text;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class json_users : System.Web.UI.Page
	{
		protected void Page_Load(object sender, EventArgs e)
		{
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet(" select username, displayname,Department deptname from users_users  order by username asc  ");
			base.Response.Write(this.DataTableToJson(dataSet.Tables[0]));
		}

		public string DataTableToJson(System.Data.DataTable tb)
		{
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
			stringBuilder.Append("{\"data\":[");
			string item = "";
			int index = 1;
			int count = tb.Rows.Count;
			foreach (System.Data.DataRow dataRow in tb.Rows)
			{
				// Only the last row omits the trailing comma, so no comma comes before "]". An
				// empty table gives {"data":[]}.
				if (index == count)
				{
					// A database NULL arrives as DBNull rather than null, and its ToString is
					// empty, so it is written as "".
					item = "[\"" + ((dataRow["username"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["username"].ToString())) + "\",\"" + ((dataRow["displayname"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["displayname"].ToString())) + "\",\"" + ((dataRow["deptname"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["deptname"].ToString())) + "\"]";
				}
				else
				{
					item = "[\"" + ((dataRow["username"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["username"].ToString())) + "\",\"" + ((dataRow["displayname"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["displayname"].ToString())) + "\",\"" + ((dataRow["deptname"] == null) ? null : HttpUtility.JavaScriptStringEncode(dataRow["deptname"].ToString())) + "\"],";
				}
				stringBuilder.Append(item);
				index++;
			}
			stringBuilder.Append("]}");
			return stringBuilder.ToString();
		}
	}
}
