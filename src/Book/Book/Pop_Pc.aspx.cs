/*
 * Popup that lists the PCs of one area and marks each as free or in conflict for a requested time
 * window. The window is rebuilt on every request from the query date plus start and end times. The
 * area list is filled on the first load and preselected to the user's area. Bind loads the PCs of
 * the selected area into gv_pc, and isFree checks one id against the window through MOService with
 * the kind "pc".
 */
using System;
using System.Data;
using Book.BLL;

namespace Book.Book
{
    public partial class Pop_Pc : System.Web.UI.Page
    {
        public DateTime _start = new DateTime();
        public DateTime _end = new DateTime();

        protected void Page_Load(object sender, EventArgs e)
        {
            // For example, dt=2024-03-05 with starttime=09:00 gives 2024-03-05 09:00. This parse
            // runs on postbacks too, so a rebind after an area change still has the window.
            _start = DateTime.Parse(Request.QueryString["dt"] + " " + Request["starttime"]);
            _end = DateTime.Parse(Request.QueryString["dt"] + " " + Request["endtime"]);
            if (!this.Page.IsPostBack)
            {
                DataSet ds = CategoryHelper.GetArea();
                ddl_area.DataTextField = "areaname";
                ddl_area.DataValueField = "id";
                ddl_area.DataSource = ds;
                ddl_area.DataBind();
                ddl_area.Visible = true;
                int aid = 0;
                aid = CategoryHelper.GetAidByUid(UserHelper.GetUserId);
                if (aid > 0)
                {
                    try
                    {
                        // FindByValue returns null when the user's area is not in the list; the
                        // empty catch then leaves the first area selected.
                        ddl_area.Items.FindByValue(aid.ToString()).Selected = true;
                    }
                    catch { }
                }
            }
            if (!this.Page.IsPostBack)
            {
                Bind();
            }
        }

        protected void ddl_area_SelectedIndexChanged(object sender, EventArgs e)
        {
            Bind();
        }

        //绑定服务
        public void Bind()
        {
            DataSet ds = new DataSet();
            // The selected value is the area "id" column bound above.
            ds = CategoryHelper.GetPc(int.Parse(ddl_area.SelectedItem.Value));
            gv_pc.DataSource = ds;
            gv_pc.DataBind();
        }
        public string isFree(Object _roomid)
        {
            if (MOService.isFree(_start, _end, "pc", _roomid.ToString()))
            {
                return "<font color=green>空闲</font>";
            }
            else
            {
                return "<font color=red>冲突</font>";
            }
        }

    }
}
