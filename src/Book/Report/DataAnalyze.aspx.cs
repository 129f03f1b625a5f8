/*
 * Monthly resource-usage report page. On first load it fills the year and month lists, selects the
 * current month, binds the two name lists read from XML files and the room list, and then computes
 * hours per room; later postbacks recompute after a change of month or year. Room ids and hour
 * totals travel between server and page in hidden fields, and hf_hours holds one value per id in
 * hf_roomids order. The public Get* methods count bookings, or sum their numbers, for one text
 * found in others1 or others2 within the selected month.
 */
using System;
using System.Linq;
using System.Web;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public partial class DataAnalyze : System.Web.UI.Page
    {
        public object GetOther1Count(string other)
        {
            // Builds the month's first day as text; for example, year Y and month 3 give "Y-3-1".
            // The upper bound adds one month, so the range covers the whole calendar month.
            // Bookings with process 2 or 4 are excluded. Quotes in other are doubled and null is
            // treated as empty, so an empty text matches every row.
            string dt1 = ddl_year.SelectedItem.Text + "-" + ddl_month.SelectedItem.Text + "-1";
            return DBHelper.Instance.ExeScalar(" select COUNT(*) from book_booklist where  process<>2 and process<>4 and  begintime>='"+dt1+"' and begintime<'"+DateTime.Parse(dt1).AddMonths(1).ToString()+"' and  others1 like '%" + (other ?? "").Replace("'", "''") + "%' ");
        }


        public object GetOther2Count(string other)
        {
            string dt1 = ddl_year.SelectedItem.Text + "-" + ddl_month.SelectedItem.Text + "-1";
            // Same filter as GetOther1Count, matched against others2 instead.
            return DBHelper.Instance.ExeScalar(" select COUNT(*) from book_booklist where  process<>2 and process<>4 and  begintime>='" + dt1 + "' and begintime<'" + DateTime.Parse(dt1).AddMonths(1).ToString() + "' and  others2 like '%" + (other ?? "").Replace("'", "''") + "%' ");
        }

        public object GetOther1Num(string other)
        {
            string dt1 = ddl_year.SelectedItem.Text + "-" + ddl_month.SelectedItem.Text + "-1";
            // Sums the numbers column, cast to int, over the matching rows. SQL SUM over no rows
            // yields NULL rather than 0.
            return DBHelper.Instance.ExeScalar(" select sum( cast(numbers as int )) from book_booklist where  process<>2 and process<>4 and 1=1 and  begintime>='" + dt1 + "' and begintime<'" + DateTime.Parse(dt1).AddMonths(1).ToString() + "' and  others1 like '%" + (other ?? "").Replace("'", "''") + "%' ");
        }

        public object GetOther2Num(string other)
        {
            string dt1 = ddl_year.SelectedItem.Text + "-" + ddl_month.SelectedItem.Text + "-1";
            return DBHelper.Instance.ExeScalar(" select sum( cast(numbers as int )) from book_booklist where  process<>2 and process<>4 and  1=1 and begintime>='" + dt1 + "' and begintime<'" + DateTime.Parse(dt1).AddMonths(1).ToString() + "' and  others2 like '%" + (other ?? "").Replace("'", "''") + "%' ");
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                this.InitYear();
                this.InitMonth();

                int year = System.DateTime.Now.Year;
                int month = System.DateTime.Now.Month;

                // FindByValue finds a match because InitYear covers five years back to two ahead,
                // and InitMonth writes months unpadded, the same way Month.ToString() does.
                this.ddl_year.Items.FindByValue(year.ToString()).Selected=true;
                this.ddl_month.Items.FindByValue(month.ToString()).Selected = true;

                //初始化
                this.InitOther();

                //资源和时长列表，先初始化资源列表
                DataSet ds = DBHelper.Instance.ExeDataSet("  select  id, catname, num from book_categories where cattype='room' order by  areaid asc  ");

               

                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    hf_roomids.Value += dr["id"].ToString() + ";";
                }

                // BuildSQL later splits this value on commas, so it depends on the form
                // Helper.FormatIds leaves the semicolon-joined list in. Because the list sits in a
                // hidden field, later postbacks read it back from the form.
                hf_roomids.Value = Helper.FormatIds(hf_roomids.Value);//去除逗号




                // The repeater is bound to the same rows, ordered by areaid, that fixed the order
                // of ids in hf_roomids.
                this.rpt_room.DataSource = ds;
                this.rpt_room.DataBind();


                this.BuildSQL();
            }
        }



        /// <summary>
        /// 构建查询
        /// </summary>
        public void BuildSQL()
        {
            //首先清空
            hf_hours.Value = "";

            //资源使用情况
            string dt = ddl_year.Text + "-" + ddl_month.Text+"-20";



            // Day 20 only has to fall inside the selected month: DATEDIFF(month, begintime, dt)=0
            // keeps bookings from any day of that calendar month.
            string sql = "";

            string[] roomidarray = this.hf_roomids.Value.Split(new char[] { ',' });
            int arraycount = roomidarray.Length;

            foreach (string s in roomidarray)
            {
                int roomid;
                int.TryParse(s, out roomid);
                // One SELECT per room is appended to a single batch, so the DataSet gets one
                // result table per id. An id that fails TryParse becomes 0.
                sql += " select sum(datediff(n,begintime,endtime))/60.0 as hours from book_booklist where roomid=" + roomid.ToString() + " and  process<>2 and process<>4 and datediff(month,begintime,'" + dt + "')=0";
            }

            DataSet ds = DBHelper.Instance.ExeDataSet(sql);


            for (int i = 0; i < arraycount; i++)
            {
                // Table i belongs to the i-th id because the batch kept the split order. Hours are
                // minutes/60.0, and each value is followed by a comma. A room with no bookings
                // yields NULL and so leaves an empty entry.
                this.hf_hours.Value += ds.Tables[i].Rows[0][0].ToString()+",";
            }



            

          
        }

        public  void InitOther()
        {

          

            //初始化
            this.hf_it.Value = "";
            this.hf_admin.Value = "";



            DataSet ds1,ds2;

            // Both name lists come from XML files through Helper.Readxml. Each hidden field is
            // cleared first, so repeated calls on postback don't append to the old names.
            ds1 = Helper.Readxml(VarHelper.Other1Xmlpath);
            ds2 = Helper.Readxml(VarHelper.Other2Xmlpath);

            //hidden记录各个资源名称
            foreach (DataRow dr in ds1.Tables[0].Rows)
            {
                hf_it.Value += dr["name"].ToString() + ";";
            }

            hf_it.Value = Helper.FormatIds(hf_it.Value);



            foreach (DataRow dr in ds2.Tables[0].Rows)
            {
                hf_admin.Value += dr["name"].ToString() + ";";
            }
            hf_admin.Value = Helper.FormatIds(hf_admin.Value);



            // The repeaters use the same DataSets whose names filled the hidden fields, so both
            // follow the XML row order.
            this.rpt_other1.DataSource = ds1;
            this.rpt_other1.DataBind();


            this.rpt_other2.DataSource = ds2;
            this.rpt_other2.DataBind();
           

        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Only the hours are recomputed; the XML lists and their bindings stay as they are.
            BuildSQL();
        }


        /// <summary>
        /// 初始化年
        /// </summary>
        public  void InitYear()
        {
            int year = System.DateTime.Now.Year;

            // Eight years, from five before the current year through two after.
            for (int i = year - 5; i <= year + 2; i++)
            {
                ddl_year.Items.Add(i.ToString());
            }
        }

        /// <summary>
        /// 初始化月份
        /// </summary>
        public void InitMonth()
        {
            int year = System.DateTime.Now.Year;

            for (int i = 1; i <= 12; i++)
            {
                ddl_month.Items.Add(i.ToString());
            }

        }



        protected void ddl_year_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Recomputes the hours first, then rereads and rebinds the XML lists for the new
            // selection.
            this.BuildSQL();
            this.InitOther();
        }

        protected void ddl_month_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.BuildSQL();
            this.InitOther();
        }
    }
}
