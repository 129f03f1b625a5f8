/*
 * Builds a month grid that shows, for each department and each day, how many meetings were booked.
 * On the first request the page fills the year list, selects the current year, highlights the
 * current month link and binds the current month. A month-link click or a year change rebuilds the
 * grid for the chosen year and month. The month is kept in ViewState so that a year change can
 * reuse it. Bind gets two result sets from GetData and passes them to CountWeekAndDay, which
 * writes a header row of day numbers and then one row per department into tbl_cal.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;


using System.Data.SqlClient;

namespace Book.Book
{
    public partial class Month_Times : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!this.Page.IsPostBack)
            {
                //初始化年份
                //设置显示
                int year = DateTime.Now.Year;
                int month = DateTime.Now.Month;
                // The month is stored here as an int, but lbm_click stores it as a string;
                // ddl_year_SelectedIndexChanged reads it with ToString, so both forms work.
                ViewState["month"] = month;
                // The year list must be filled before the current year is selected below. If that
                // value were missing, the empty catch would leave the first item selected.
                InitYear();
                //选中年
                try
                {
                    ddl_year.SelectedValue = DateTime.Today.Year.ToString();
                }
                catch { }
                //设置本月
                setCurrentMonth(month);

                //绑定
                Bind(DateTime.Now);
            }
        }
        /// <summary>
        /// The link's CommandArgument holds the month number, for example "3". It is saved to
        /// ViewState so that a later year change rebinds the same month.
        /// </summary>
        public void lbm_click(object sender, EventArgs e)
        {

            string _month = ((LinkButton)sender).CommandArgument;
            ViewState["month"] = _month;

            //选中月
            DateTime dt = DateTime.Parse(ddl_year.SelectedItem.Value + "-" + _month + "-1");
            setCurrentMonth(int.Parse(_month));
            //绑定
            Bind(dt);
        }
        //**********************绑定日历********************//
        public void Bind(DateTime dt)
        {
            //得到一个月的数据
            DataSet ds = GetData(dt);
            // The tables come back in the order of the two statements in GetData: Tables[0] is the
            // department list and Tables[1] is the per-day counts.
            CountWeekAndDay(dt, ds.Tables[0], ds.Tables[1]);

        }
        //初始化年，多取2头
        public void InitYear()
        {
            int year = DateTime.Now.Year;
            // In 2024 this adds 2019 through 2026, which is eight items.
            for (int i = year - 5; i <= year + 2; i++)
            {
                ddl_year.Items.Add(i.ToString());
            }
        }
        /// <summary>
        /// 设置本月
        /// </summary>
        /// <param name="month"></param>
        public void setCurrentMonth(int month)
        {
            foreach (Control c in ph_month.Controls)
            {
                if (c is LinkButton)
                {
                    LinkButton lb = (LinkButton)c;
                    // The match is on the plain text of the month number, so a CommandArgument
                    // written as "03" would never be highlighted. Every other link has its class
                    // reset, so only one link stays green.
                    if (lb.CommandArgument == month.ToString())
                    {
                        lb.CssClass = "btn btn-flat btn-xs bg-green";
                    }
                    else
                    {
                        lb.CssClass = "btn btn-flat btn-xs";
                    }
                }
            }
        }

        /// <summary>
        /// 查询日历数据
        /// </summary>
        /// <param name="dt"></param>
        public DataSet GetData(DateTime dt)
        {
            // The first day is written without zero padding, for example "2024-3-1". The exclusive
            // upper bound comes from AddMonths, for example "2024-04-01"; for December,
            // "2024-12-1" gives "2025-01-01".
            string _day = dt.Year.ToString() + "-" + dt.Month.ToString() + "-1";
            //取科室列表 取会议部门列表
            DateTime d = DateTime.Parse(_day);
            d = d.AddMonths(1);
            string _day2 = d.ToString("yyyy-MM-dd");

            //取本月开会科室
            string sql = @"
select  distinct  contactdept as dept  from book_booklist where begintime>='" + _day + "' and endtime<'" + _day2 + @"'  
union  
select catname as dept from users_dept ; 
";
            //取本月开会明细记录
            string sql2 = @" 
select dept, (case when count is null then 0 else count end) count,begintime     from

(

select  distinct  contactdept as dept  from book_booklist where begintime>='" + _day + "' and endtime<'" + _day2 + @"'  
union  
select catname as dept from users_dept

) A left join

(
select COUNT(*) count, contactdept, CONVERT(nvarchar(20), begintime,23) begintime  from book_booklist where process<>2 and process<>4 and  begintime>='" + _day + "' and endtime<'" + _day2 + @"' group by contactdept, CONVERT(nvarchar(20), begintime,23)
) B    on A.dept=B.contactdept             
";

            // Both statements run in one batch. The first lists every department, taken as the
            // union of this month's booking departments and users_dept, with duplicates removed.
            // The second left-joins that list to the counts per department and day, excluding
            // bookings whose process is 2 or 4. Style 23 turns begintime into yyyy-mm-dd, and a
            // department with no bookings gets count 0 and a null date.
            return DBHelper.Instance.ExeDataSet(sql + sql2);
        }
        /// <summary>
        /// Row 0 is the header. Row j for j ≥ 1 shows dtDept.Rows[j-1], so the loop runs up to
        /// deptrscount inclusive.
        /// </summary>
        private void CountWeekAndDay(DateTime dt, DataTable dtDept, DataTable dtDetail)
        {
            string _dept = "";
            string _bindSql = "";
            int deptrscount = dtDept.Rows.Count;
            string _day = "";
            // One extra column holds the department label. For March, 31 days give daycount 32:
            // column 0 for the label and columns 1 to 31 for the days.
            int daycount = DateTime.DaysInMonth(dt.Year, dt.Month) + 1;
            DateTime firstDay = DateTime.Parse(dt.Year.ToString() + "-" + dt.Month.ToString() + "-01");


            string _cz = "";
            // 写列表头 科室+31天=32列
            for (int j = 0; j <= deptrscount; j++)
            {
                //写行
                HtmlTableRow tr = new HtmlTableRow();
                //写每行
                if (j == 0) //是表头
                {
                    //写表头 31天
                    for (int i = 0; i < daycount; i++)
                    {
                        if (i == 0)
                        {
                            //第一格
                            HtmlTableCell firstdh = new HtmlTableCell();
                            firstdh.Attributes.Add("class", "tbheader");
                            firstdh.Controls.Add(new LiteralControl("<div class=bioheader></div>"));
                            tr.Cells.Add(firstdh);
                        }
                        else
                        {
                            // Column i stands for day i, which is firstDay plus i-1 days. Saturday
                            // and Sunday headers get the extra "weekday" class.
                            if (firstDay.AddDays(i - 1).DayOfWeek.ToString() == "Saturday" || firstDay.AddDays(i - 1).DayOfWeek.ToString() == "Sunday")
                            {
                                //星期天，写红
                                HtmlTableCell t = new HtmlTableCell();
                                t.Attributes.Add("class", "tbheader weekday");
                                t.Controls.Add(new LiteralControl(i.ToString()));
                                tr.Cells.Add(t);
                            }
                            else
                            {
                                HtmlTableCell t = new HtmlTableCell();
                                t.Attributes.Add("class", "tbheader");
                                t.Controls.Add(new LiteralControl(i.ToString()));
                                tr.Cells.Add(t);
                            }
                        }
                    }

                }
                else
                {
                    for (int i = 0; i < daycount; i++)
                    {
                        if (i == 0)
                        {
                            //第一列
                            HtmlTableCell c = new HtmlTableCell();
                            c.Attributes.Add("class", "tbheader hd");
                            // Department names are HTML-encoded before being written as literal
                            // markup.
                            c.Controls.Add(new LiteralControl(Server.HtmlEncode(dtDept.Rows[j - 1]["dept"].ToString())));
                            tr.Cells.Add(c);
                        }
                        else
                        {
                            //其它列
                            //当前科室
                            _dept = dtDept.Rows[j - 1]["dept"].ToString();
                            //当前日期
                            _day = firstDay.AddDays(i - 1).ToString("yyyy-MM-dd");
                            //当前时间
                            _bindSql = " ( begintime >= #" + _day + "#  and  begintime < #" + firstDay.AddDays(i) + "# ) ";
                            //***定制显示
                            DataView dv = new DataView(dtDetail);
                            // Apostrophes are doubled so that a department name such as O'Neil
                            // does not break the RowFilter expression.
                            dv.RowFilter = " dept='" + _dept.Replace("'", "''") + "'   and " + _bindSql;
                            if (dv.Count > 0)
                            {
                                HtmlTableCell c = new HtmlTableCell();
                                c.Attributes.Add("class", "tbcell");


                                _cz = "";
                                // The detail rows are grouped by department and day, so the first
                                // match holds that day's count. Clicking the cell opens
                                // ViewMeeting.aspx for this URL-encoded department and this day
                                // through the page's Pop script.
                                _cz = "<div onclick=\"Pop('../book/ViewMeeting.aspx?dept=" + Server.UrlEncode(_dept) + "&dt=" + _day + "','1000','550','查看会议');return false;\" class=contleave>" + dv[0]["count"] + "</div>";
                                c.Controls.Add(new LiteralControl(_cz));
                                tr.Cells.Add(c);
                            }
                            else
                            {
                                //写列
                                HtmlTableCell c = new HtmlTableCell();
                                c.Attributes.Add("class", "tbcell");
                                c.Controls.Add(new LiteralControl("&nbsp;"));
                                tr.Cells.Add(c);

                            }
                        }
                    }
                }
                //写行完成
                tbl_cal.Rows.Add(tr);
            }
        }

        protected void ddl_year_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This depends on ViewState["month"] having been set on the first load or by a month
            // click.
            string _month = ViewState["month"].ToString();

            //选中月
            DateTime dt = DateTime.Parse(ddl_year.SelectedItem.Value + "-" + _month + "-1");
            //绑定
            Bind(dt); 
        }       
        
    }
}
