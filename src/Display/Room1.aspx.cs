/*
 * Room display page. It parses a numeric roomid, shows that room's catname from book_categories in
 * lbl_roomname, and sets the public picid to the room id when template1/{roomid}.png exists, or to
 * 0 when it does not.
 */
using System;

using System.Web.UI;
using System.Web.UI.WebControls;
using System.IO;

namespace Display
{
    public partial class Room1 : System.Web.UI.Page
    {
        public int roomid;
        public int picid;
        protected void Page_Load(object sender, EventArgs e)
        {
           
            

            // A missing or non-numeric roomid ends the load here, leaving roomid and picid at 0
            // and the label unset.
            try
            {
                 roomid = int.Parse(Request["roomid"]);
               
            }
            catch
            {
                return;
            }
            string sql = "select catname from book_categories where id=" + roomid.ToString();
            // An unknown id makes ExeScalar return null, which shows as an empty label.
            lbl_roomname.Text = DBHelper.Instance.ExeScalar(sql)?.ToString() ?? "";

            if (!File.Exists(Server.MapPath("template1/" + roomid.ToString() + ".png")))
            {
                picid = 0;
            }
            else
            {
                 picid =  roomid;
            }

           
              
        }
    }
}
