/*
 * Shows the rooms of one area together with that area's saved layout data. Bind reads the area
 * from the area control's dropdown, fills the room repeater and sets initdata. It runs on first
 * render and again whenever the area changes.
 */
using System;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Web.UI.HtmlControls;
namespace Book.Book
{
    public partial class RoomLayer : System.Web.UI.Page
    {


        protected void Page_PreRender(object sender, EventArgs e)
        {
            if (!this.Page.IsPostBack)
            {
                this.Bind();

                // Only administrators see pnl_hd.
                if (UserHelper.IsInAnyRoles("administrators"))
                {
                    pnl_hd.Visible = true;
                }
                else
                {
                    pnl_hd.Visible = false;
                }
            }
        }


        public void area1_changed(object sender, EventArgs e)
        {
            this.Bind();
        }

        /// <summary>
        /// Holds the area's stored layout JSON after Bind, or "[]" when none is stored.
        /// </summary>
        public object initdata = "";
        public void Bind()
        {
            int aid = 0;
            DropDownList  ddl  = area1.FindControl("ddl_area") as DropDownList;
            // With no area selected, aid stays 0 and both queries run for area 0.
            if (ddl.SelectedItem != null)
            {
                aid = int.Parse(ddl.SelectedItem.Value);
            }
            string sql = " select catname,num,id from book_categories where cattype='room' and areaid=" + aid + "  order by orderid asc ";
            roomlist.DataSource = DBHelper.Instance.ExeDataSet(sql);
            roomlist.DataBind();

            initdata = DBHelper.Instance.ExeScalar("select json from book_roomlayer where aid=" + aid);
            // A missing row gives null and an empty json column gives "", and both fall back to an
            // empty JSON array.
            if (initdata == null || initdata.ToString() == "")
            {
                initdata = "[]";
            }

        }


    }
}
