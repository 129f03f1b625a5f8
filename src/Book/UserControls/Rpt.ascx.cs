/*
 * Report header control that tracks a chosen year and month. The first render fills the year list,
 * selects the current year, stores the current month in ViewState and highlights its month button.
 * Later changes to the year, the area or the month all end in Bind, which writes the chosen year
 * and month into lbl_dt. The setup sits in PreRender rather than Load, so the child area control's
 * own Load has already filled its area list.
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
namespace Book.UserControls
{
    public partial class Rpt : System.Web.UI.UserControl
    {
        protected void Page_PreRender(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                int y = DateTime.Now.Year;
                int m = DateTime.Now.Month;
                // ViewState keeps the month across postbacks; it holds an int here and a string
                // after a month click, and both print the same.
                ViewState["month"] = m;
                InitYear();
                try
                {
                    ddl_year.SelectedValue = DateTime.Today.Year.ToString();
                }
                catch { }
                setCurrentMonth(m);
                Bind();
            }


        }
        public void InitYear()
        {
            int ctryear = DateTime.Now.Year;
            // The list holds eight years: with current year Y it runs from Y-5 through Y+2.
            for (int i = ctryear - 5; i <= ctryear + 2; i++)
            {

                ddl_year.Items.Add(i.ToString());
            }
        }
        public void setCurrentMonth(int month)
        {
            foreach (Control wc in ph_month.Controls)
            {
                if (wc is LinkButton)
                {
                    LinkButton lb = (LinkButton)wc;
                    // Only LinkButtons placed directly in ph_month are visited; the one whose
                    // CommandArgument matches the month gets the highlight class, and every other
                    // one loses it.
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
        public DataTable GetRoomData(int aid)
        {
            return DBHelper.Instance.ExeDataSet(@" select catname,num,id from book_categories where cattype='room' and areaid=" + aid.ToString() + " order by orderid asc ").Tables[0];
        }

        protected void ddl_year_SelectedIndexChanged(object sender, EventArgs e)
        {
            DateTime perioddate = DateTime.Parse(ddl_year.SelectedItem.Value + "-" + ViewState["month"].ToString() + "-1");
            Bind();
        }
        public void area1_changed(System.Object sender, EventArgs e)
        {
            Bind();
        }

        public void lbm_click(object sender, EventArgs e)
        {
            string month = ((LinkButton)sender).CommandArgument;

            ViewState["month"] = month;
            DateTime perioddate = DateTime.Parse(ddl_year.SelectedItem.Value + "-" + month + "-1");

            this.setCurrentMonth(int.Parse(month));
            Bind();

        }
        public void Bind()
        {
            DropDownList ddl_area = area1.FindControl("ddl_area") as DropDownList;
            int aid = 0;
            if (ddl_area.SelectedItem != null)
            {
                aid = int.Parse(ddl_area.SelectedItem.Value);
            }
            // The label reads year-month-2 with the month unpadded, so year Y and month 3 give
            // Y-3-2.
            lbl_dt.Text = ddl_year.SelectedItem.Value + "-" + ViewState["month"].ToString() + "-2";


        }

    }
}
