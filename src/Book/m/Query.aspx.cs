/*
 * Mobile search for one day's bookings. The first request sets the date box to today and fills the
 * room list with each room as name(num), keyed by id. The search button runs Bind, which queries
 * the chosen room on the chosen day.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.m
{
    public class _query : System.Web.UI.Page
    {
        protected global::Book.m.menu._menuascx _menuascx1;

        protected DropDownList ddl_room;

        protected TextBox txt_start;

        protected Button btn_search;

        protected Repeater rpt_query;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Filling only on the first request keeps postbacks from adding the rooms a second
            // time.
            if (!Page.IsPostBack)
            {

                txt_start.Text = System.DateTime.Now.ToString("yyyy-MM-dd");
                string sql = @" select id, catname,num from book_categories where cattype='room' order by catname asc  ";
                DataSet ds = DBHelper.Instance.ExeDataSet(sql);
                foreach (DataRow item in ds.Tables[0].Rows)
                {
                    ddl_room.Items.Add(new ListItem(item["catname"] + "(" + item["num"] + ")", item["id"].ToString()));
                }
            }
        }

        public void Bind()
        {
            string sql = @"select contactname, begintime,endtime, numbers,roomname, contactdept, contacttel, intro from book_booklist where process<>2 and process<>4 ";
            // An empty value leaves the room filter out; otherwise int.Parse keeps the id numeric
            // and throws on anything else.
            if (ddl_room.SelectedItem.Value != "")
            {
                sql += " and  roomid=" + int.Parse(ddl_room.SelectedItem.Value);
            }
            sql += " and datediff(day,begintime,'" + txt_start.Text.Replace("'", "''") + "')=0";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            rpt_query.DataSource = ds;
            rpt_query.DataBind();
        }

        protected void btn_search_Click(object sender, EventArgs e)
        {
            Bind();
        }
    }
}
