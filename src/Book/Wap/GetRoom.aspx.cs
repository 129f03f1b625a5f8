/*
 * Answers with a JSON object holding the name of the category whose id is the roomid request
 * value, or an empty name when none is found.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Wap
{
    public class GetRoom : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string roomid = Request["roomid"];
            // int.Parse throws on a missing or non-numeric roomid.
            string sql = "select catname from book_categories where id=" + int.Parse(roomid);
            string roomname = DBHelper.Instance.ExeScalar(sql)?.ToString() ?? "";
            string jsonText = "{\"roomname\":\"" + HttpUtility.JavaScriptStringEncode(roomname) + "\"}";
            Response.Write(jsonText);
        }
    }
}
