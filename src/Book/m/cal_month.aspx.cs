/*
 * Fills the room dropdown with every room that has a matching area, sorted by name. The selected
 * room comes from the roomid query value, or else from the vroomid cookie. A query value is stored
 * in that cookie for 20 days with path "/", and the list is rebound on every request, postbacks
 * included.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.m
{
    public partial class cal_month : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string s = @" select book_categories.id, book_categories.catname from book_categories inner join book_category_area
on book_categories.areaid=book_category_area.id where cattype='room'
order by book_categories.catname asc ";
            ddl_room.DataSource = DBHelper.Instance.ExeDataSet(s);
            ddl_room.DataTextField = "catname";
            ddl_room.DataValueField = "id";
            ddl_room.DataBind();
            if (Request.QueryString["roomid"] != null)
            {
                // A roomid not in the list (e.g. a deleted room) leaves the first room selected.
                ListItem room = ddl_room.Items.FindByValue(Request.QueryString["roomid"]);
                if (room != null)
                {
                    room.Selected = true;
                }
                // Stores the room actually selected, so an unknown roomid saves the first room's
                // id.
                Response.Cookies["vroomid"].Value = ddl_room.SelectedValue;
                Response.Cookies["vroomid"].Expires = DateTime.Now.AddDays(20);
                Response.Cookies["vroomid"].Path = "/";
            }
            else
            {
                if (Request.Cookies["vroomid"] != null)
                {
                    try
                    {
                        // FindByValue returns null for a room that is no longer listed. The
                        // resulting exception is caught, the cookie is expired and the first room
                        // is selected.
                        ddl_room.Items.FindByValue(Request.Cookies["vroomid"].Value).Selected = true;
                    }
                    catch
                    {
                        Response.Cookies["vroomid"].Expires = DateTime.Now.AddDays(-1);
                        ddl_room.SelectedIndex = 0;
                    }
                }
            }
        }
    }
}
