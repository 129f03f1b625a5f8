/*
 * Popup that lists the rooms of an area with a free or conflict status for the requested window.
 * Column header texts come from RoomProperty.xml on every request. On the first load the area list
 * is bound, and the preselected area is either the one that owns the roomid in the query or,
 * without that parameter, the user's own area. Bind fills gv_room for the chosen area, and isFree
 * checks one room against the window through MOService with the kind "room".
 */
using System;
using System.Data;
using Book.BLL;

namespace Book.Book
{
    public partial class Pop_Room : System.Web.UI.Page
    {
        public string projectorhead = "";
        public string pchead = "";
        public string tchead = "";
        public string vtchead = "";
        public string numhead = "";
        public DateTime _start = new DateTime();
        public DateTime _end = new DateTime();

        protected void Page_Load(object sender, EventArgs e)
        {
            // The date comes from the query string and the times come from Request, so they can
            // arrive through the query or the form. The window is rebuilt on each request.
            _start = DateTime.Parse(Request.QueryString["dt"] + " " + Request["starttime"]);
            _end = DateTime.Parse(Request.QueryString["dt"] + " " + Request["endtime"]);

            //读取配置文件
            DataTable _config = Helper.ReadConfigXml(@"~/app_data/RoomProperty.xml");
            //初始化头部

               projectorhead = Helper.ReadConfigValue(_config, "hasproject").ToString();
               // The config keys are "hasproject", "haspc", "hastc", "hasvtc" and "num". Each
               // value is turned into a string for the public header fields.
               pchead = Helper.ReadConfigValue(_config, "haspc").ToString();
               tchead = Helper.ReadConfigValue(_config, "hastc").ToString();
               vtchead = Helper.ReadConfigValue(_config, "hasvtc").ToString();
               numhead = Helper.ReadConfigValue(_config, "num").ToString();   

            if (!this.Page.IsPostBack)
            {
                DataSet ds = CategoryHelper.GetArea();
                ddl_area.DataTextField = "areaname";
                ddl_area.DataValueField = "id";
                ddl_area.DataSource = ds;
                ddl_area.DataBind();
                ddl_area.Visible = true;
                int aid = 0;
                //指定
                if (Request.QueryString["roomid"] != null)
                {
                    // roomid is parsed to int before it is concatenated, so a non-numeric value
                    // throws before the query runs. The room's areaid then decides which area is
                    // preselected.
                    aid = int.Parse(DBHelper.Instance.ExeScalar(" select areaid from book_categories where id=" + int.Parse(Request.QueryString["roomid"]).ToString()).ToString());
                }
                else
                {
                    aid = CategoryHelper.GetAidByUid(UserHelper.GetUserId);
                }
                if (aid > 0)
                {
                    try
                    {
                        // When the looked-up area is not among the items, FindByValue gives null
                        // and the catch keeps the first area.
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
            // The selected value is the area "id" bound above.
            ds = CategoryHelper.GetRoom(int.Parse(ddl_area.SelectedItem.Value));
            gv_room.DataSource = ds;
            gv_room.DataBind();
        }
        public string isFree(Object _roomid)
        {
            if (MOService.isFree(_start, _end, "room", _roomid.ToString()))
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
