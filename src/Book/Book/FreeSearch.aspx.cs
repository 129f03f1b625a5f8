/*
 * Finds which rooms match the chosen features and capacity, and whether each is busy in a time
 * slot on a date. Page_Load reads the feature labels from RoomProperty.xml on every request. The
 * first PreRender puts those labels on the checkboxes, fills the time lists and runs BindRoom and
 * then Bind. Bind filters book_categories by the ticked features, capacity and rooms, and marks
 * each room busy or free either through MOService or through one batched count query. It then
 * binds RoomInfo rows to gv_list, and changing the area or pressing the search button repeats the
 * search.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Book.BLL;
using System.Collections;

using DayPilot.Web.Ui.Recurrence;
namespace Book.Book
{
    public partial class FreeSearch : Page
    {
       
        /// <summary>
        /// These labels serve as checkbox captions and are also appended to room names in Bind.
        /// </summary>
        public string projectorhead = "";

        public string pchead = "";
       
        public string tchead = "";
        
        public string vtchead = "";
        
        public string numhead = "";
        
        public string prev1 = "";
        
        public string prev2 = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            // Read on every request, postbacks included, because Bind needs the labels when it
            // builds room names.
            DataTable dt = Helper.ReadConfigXml("~/app_data/RoomProperty.xml");

            projectorhead = Helper.ReadConfigValue(dt, "hasproject").ToString();
            pchead = Helper.ReadConfigValue(dt, "haspc").ToString();
            tchead = Helper.ReadConfigValue(dt, "hastc").ToString();
            vtchead= Helper.ReadConfigValue(dt, "hasvtc").ToString();
            numhead = Helper.ReadConfigValue(dt, "num").ToString();
            prev1 = Helper.ReadConfigValue(dt, "prev1").ToString();
            prev2 = Helper.ReadConfigValue(dt, "prev2").ToString();
        }

        protected void Page_PreRender(object sender, EventArgs e)
        {


           
            // Defaults are set once; later postbacks keep the user's choices in view state.
            if (!Page.IsPostBack)
            {
                txt_startdate.Text = DateTime.Today.ToString("yyyy-MM-dd");
                cb_hasprojector.Text = projectorhead;
                cb_haspc.Text = pchead;
                cb_hastc.Text = tchead;
                cb_hasvtc.Text = vtchead;
                lbl_num.Text = numhead;
                cb_prev1.Text = prev1;
                cb_prev2.Text = prev2;
                Helper.FillTimes(ddl_starttime);
                Helper.FillTimes(ddl_endtime);

                try
                {
                    // FindByText returns null when no item has that text, and the catch then
                    // leaves the default selection; after 23:00 the end list is searched for
                    // "00:00".
                    this.ddl_starttime.Items.FindByText(System.DateTime.Now.ToString("HH") + ":00").Selected = true;
                    this.ddl_endtime.Items.FindByText(System.DateTime.Now.AddHours(1).ToString("HH") + ":00").Selected = true;

                }
                catch { }

                // BindRoom runs first so that cbl_place holds the area's rooms when Bind collects
                // room ids.
                BindRoom();



                
                Bind();

            }

        }

   

   

        protected void Button3_Click(object sender, EventArgs e)
        {
            Bind();
        }


 

        /// <summary>
        /// A count above 0 yields the busy label. Otherwise the method returns a link to
        /// addbook.aspx carrying the date, the date joined with each time value (the date plus
        /// "09:00" gives from "date 09:00") and the room id. Both arguments must hold integers or
        /// int.Parse throws.
        /// </summary>
        public string GetUrl(object _count, object _roomid)
        {
            int count = int.Parse(_count.ToString());
            int roomid = int.Parse(_roomid.ToString());

            if (count > 0)
            {
                return "<font color=red>使用中Busy</font>";


            }

            else
            {

                string date = this.txt_startdate.Text;

                string from = date + " " + this.ddl_starttime.SelectedItem.Value;

                string to = date + " " + this.ddl_endtime.SelectedItem.Value;

                string strUrl = "addbook.aspx?date=" + Server.UrlEncode(date) + "&from=" + Server.UrlEncode(from) + "&to=" + Server.UrlEncode(to) + "&roomid=" + roomid.ToString();
                return "<font color=green>空闲中Free  <a href="+strUrl+">快速预定</a>";
            }

         

        }


        

        public bool isFree(int _roomid, DateTime _start, DateTime _end)
        {
            DataTable dt = new DataTable();

            // Calendar data is loaded starting one day before _start, and ValidDateIsOk then
            // decides whether the range is open.
            dt = global::Book.BLL.MOService.GetOutlookCalendarExt(_roomid, _start.AddDays(-1), "room");
            if (MOService.ValidDateIsOk(_start, _end,dt))
            {
                return true;
            }
            else
            {
                return false;
            }

        }
        /// <summary>
        /// Collects one day's bookings. One-off rows that begin on day dt and every repeating row
        /// that began before the next day go into one table. RecurrenceExpander then turns the
        /// repeating rows into the occurrences that fall between dt and the following midnight.
        /// </summary>
        public DataTable GetDatax(string dt)
        {
            DataTable table = new DataTable();

            DataTable dtt = new DataTable();
           
            string strinit = "";
            string strupdate = @" select book_booklist.id, rec, username as contactname, '' as contactdept, '' as contacttel,
                     roomid, begintime, endtime, intro  ";


            strinit = strupdate + @" from book_booklist   where  DateDiff(DAY, begintime,'" + dt + @"') =0  and  (rec  is null)  and (process<>2) and (process<>4)   ";



            string strselect = @" from book_booklist  where [begintime] < '";
            string dt1 = strupdate + strselect + DateTime.Parse(dt).AddDays(1).ToString() + "' and (rec is not null)   and (process<>2) and (process<>4)   ";

            System.Data.SqlClient.SqlDataAdapter mySqlDataAdapter = new System.Data.SqlClient.SqlDataAdapter(strinit, Helper.GetCon("connectionstring"));
            mySqlDataAdapter.Fill(table);

            System.Data.SqlClient.SqlDataAdapter mySqlDataAdapter1 = new System.Data.SqlClient.SqlDataAdapter(dt1, Helper.GetCon("connectionstring"));
            // The second Fill appends to the same table, since both queries select the same
            // columns.
            mySqlDataAdapter1.Fill(table);

            return RecurrenceExpander.Expand(table, "rec", "begintime", "endtime", "id", "Mid", DateTime.Parse(dt), DateTime.Parse(dt).AddDays(1));


        }

        public void BindRoom()
        {
            int areid = 0;
            DropDownList ddl = area1.FindControl("ddl_area") as DropDownList;

            if (ddl.SelectedItem != null)
            {
                areid = int.Parse(ddl.SelectedItem.Value);
            }

            // Without an area the method returns before clearing, so the list keeps its earlier
            // rooms.
            if (areid <= 0)
            {
                return;
            }
            cbl_place.Items.Clear();
            

            string strr=" select id,catname,num from book_categories   where areaid="+areid.ToString()+@" and cattype='room' and isdelete=0 order by orderid asc ";
            DataSet dss = DBHelper.Instance.ExeDataSet(strr);
            foreach(DataRow dr in dss.Tables[0].Rows)
            {
                ListItem ls=new ListItem();
                
                // Each item reads "name (num)人", with the room id as its value.
                ls.Text = dr["catname"].ToString()+" ("+dr["num"].ToString()+")人";
                ls.Value = dr["id"].ToString();
                cbl_place.Items.Add(ls);

            }

        }


        public void area1_changed(object sender, EventArgs e)
        {
            BindRoom();
            Bind();
        }

        public void Bind()
        {
            string hasProjector = this.cb_hasprojector.Checked ? "1" : "0";
            string hasPc = this.cb_haspc.Checked ? "1" : "0";
            string hasTc = cb_hastc.Checked ? "1" : "0";
            string hasVtc = cb_hasvtc.Checked ? "1" : "0";
            string numText = txt_num.Text;
            string hasPrev1 = this.cb_prev1.Checked ? "1" : "0";
            string hasPrev2 = this.cb_prev2.Checked ? "1" : "0";



            #region 根据属性生成查询语句
            DateTime begintime;

            DateTime endtime;
            // Both times are taken on the date in txt_startdate; if either fails to parse, a
            // message is shown and the grid keeps its old rows.
            if (!DateTime.TryParse(txt_startdate.Text + " " + ddl_starttime.SelectedItem.Value, out begintime) || !DateTime.TryParse(txt_startdate.Text + " " + ddl_endtime.SelectedItem.Value, out endtime))
            {
                Helper.Result(this, "日期错误");
                return;
            }

            string roomIds = "";

            // Ticked rooms take priority; with none ticked, every enabled room is used. For rooms
            // 3, 5 and 8, ticking 5 gives "5", and ticking none gives "3,5,8".
            if (cbl_place.SelectedItem != null)
            {
                foreach (ListItem li in cbl_place.Items)
                {
                    if (li.Selected == true)
                    {
                        roomIds += li.Value + ",";
                    }
                }
                if (roomIds.EndsWith(","))
                {
                    roomIds = roomIds.Substring(0, roomIds.Length - 1);
                }
            }
            else
            {
                foreach (ListItem li in cbl_place.Items)
                {
                    if (li.Enabled == true)
                    {
                        roomIds += li.Value+ ",";
                    }
                }
                if (roomIds.EndsWith(","))
                {
                    roomIds = roomIds.Substring(0, roomIds.Length - 1);
                }
            }
            // The 1=1 lets every condition below be added as " and ...".
            string strwhere =@" select * from book_categories  where cattype='room' and 1=1 ";

            if (hasProjector == "1")
            {
                strwhere = strwhere + @"  and hasprojector=1 ";
            }
            if (hasPc == "1")
            {
                strwhere = strwhere + @"  and haspc=1 ";
            }
            if (hasTc == "1")
            {
                strwhere = strwhere + @"  and hastc=1 ";
            }
            if (hasVtc == "1")
            {
                strwhere = strwhere + @"  and hasvtc=1 ";
            }

            if (hasPrev1=="1")
            {
                strwhere = strwhere + @"  and prev1=1 ";
            }
            if (hasPrev2 == "1")
            {
                strwhere = strwhere + @"  and prev2=1 ";
            }
            if (numText != "")
            {
                decimal num;
                if (decimal.TryParse(numText, out num))
                {
                    // Text that is not a number adds no filter. A number such as 12 adds num>=12,
                    // written with the invariant culture so the decimal mark is a period.
                    strwhere = strwhere + " and num>=" + num.ToString(CultureInfo.InvariantCulture) + " ";
                }
            }
            // With an empty room list no id filter is added, so no area limit applies and matching
            // rooms from every area are searched.
            if (string.IsNullOrEmpty(roomIds))
            {
                strwhere=strwhere+ " ";
            }
            else
            {
                strwhere = strwhere + " and id in (" + roomIds + ") ";
            }
            #endregion
            MOService ser = new MOService();
            string countSql = "";
            DataSet ds = DBHelper.Instance.ExeDataSet(strwhere);
            int tablecount = ds.Tables[0].Rows.Count;
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                // One count per room is chained into a single batch. The batch returns one result
                // table per statement in row order, so ds1.Tables[i] belongs to row i. The test
                // counts bookings that overlap the slot; a booking ending exactly at begintime,
                // such as 9:00–10:00 against a 10:00 start, is not counted.
                countSql = countSql + " select count(*) from book_booklist where roomid=" + dr["id"].ToString() + @"   and process<>2 and process<>4 and  (NOT (([endtime] <= '" + begintime.ToString() + "') OR ([begintime] >= '" + endtime.ToString() + "')))";
            }
            DataSet ds1 = new DataSet();


            // If no rooms match, countSql stays empty and the loop below runs zero times, so the
            // empty ds1 is never read.
            if (countSql != "")
            {
                ds1 = DBHelper.Instance.ExeDataSet(countSql);

            }
            ArrayList arr = new ArrayList();
            for (int i = 0; i < tablecount; i++)
            {
                DataRow drm = ds.Tables[0].Rows[i];
                // With projector and PC labels P and C, capacity label N and num 10, the suffix is
                // " P,C,N10". The prev1 and prev2 labels are not added to the name.
                string roomProps = " ";
                if (drm["hasprojector"].ToString() == "1")
                {
                    roomProps = roomProps + projectorhead + ",";
                }
                if (drm["haspc"].ToString() == "1")
                {
                    roomProps = roomProps + pchead + ",";
                }
                if (drm["hastc"].ToString() == "1")
                {
                    roomProps = roomProps + tchead + ",";
                }
                if (drm["hasvtc"].ToString() == "1")
                {
                    roomProps = roomProps + vtchead + ",";
                }
                roomProps = roomProps + numhead + drm["num"];
                RoomInfo room = new RoomInfo();
                room.roomid = drm["id"].ToString();
                room.roomname = drm["catname"].ToString() + roomProps;
                // When BookHelper.isRec is set, each room is checked through isFree. count is 0
                // for free and 1 for busy, which matches GetUrl's count > 0 test.
                if (BookHelper.isRec)
                {
                    if (isFree(int.Parse(drm["id"].ToString()), begintime, endtime))
                    {
                        room.count = 0;
                    }
                    else
                    {
                        room.count = 1;
                    }
                }
                else
                {
                    room.count = int.Parse(ds1.Tables[i].Rows[0][0].ToString());
                }
                

                arr.Add(room);
            }
            // Both branches rebind, so an empty result clears the rows left from an earlier
            // search.
            if (arr.Count > 0)
            {
                gv_list.DataSource = arr;
                gv_list.DataBind();
            }
            else
            {
                gv_list.DataSource = null;
                gv_list.DataBind();
            }
        }


    }
}
