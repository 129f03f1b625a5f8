/*
 * Popup that lists the projectors of one area, each labelled free or in conflict for the requested
 * window. The window comes from the query date and the start and end times on every request. On
 * the first load the area list is bound and set to the user's area. Bind fills gv_pc with the
 * projectors of the chosen area, and isFree asks MOService about one id with the kind "projector".
 */
using System;
using System.Data;
using Book.BLL;

namespace Book.Book
{
    public partial class Pop_Projector : System.Web.UI.Page
    {
        public DateTime _start = new DateTime();
        public DateTime _end = new DateTime();

        protected void Page_Load(object sender, EventArgs e)
        {
            // This runs on every request, including postbacks, so isFree always has the window
            // when the grid is rebound.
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
                        // If the user's area id is not among the items, FindByValue yields null
                        // and the catch keeps the default selection.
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
            ds = CategoryHelper.GetProjector(int.Parse(ddl_area.SelectedItem.Value));
            gv_pc.DataSource = ds;
            gv_pc.DataBind();
        }
        public string isFree(Object _roomid)
        {
            // The result is an HTML fragment: green for free and red for a conflict.
            if (MOService.isFree(_start, _end, "projector", _roomid.ToString()))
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
