/*
 * Mobile page that shows the name of the room given by the roomid query value; a missing or
 * non-numeric value returns at once and leaves the label unset.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
namespace Book.Wap
{
    public partial class Room : WapBase
    {
        protected void Page_Load(object sender, EventArgs e)
        {

            int roomid = 0;
            try
            {
                roomid = int.Parse(Request["roomid"]);
            }
            catch
            {
                return;
            }

            string sql = "select catname from book_categories where id=" + roomid.ToString();
            // ExeScalar yields null when no room has this id: the label stays empty.
            lbl_roomname.Text = DBHelper.Instance.ExeScalar(sql)?.ToString() ?? "";

        }


    }
}
