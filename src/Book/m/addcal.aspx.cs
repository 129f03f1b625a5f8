/*
 * Renders an HTML day grid into lbl_table for the date in the query string. The header holds a
 * time column and one weekday column, followed by thirteen hourly rows from 8:00 to 20:00, each
 * with one empty cell.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.m
{
    public partial class addcal : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            BuildTable();
        }
        public void BuildTable()
        {
            // A missing or unparsable date throws, so the page fails instead of showing a grid.
            DateTime dt = DateTime.Parse(Request.QueryString["date"]);
            DateTime dtinit = dt;
            string tablehead = "<table id='tbl' class='table table-bordered'>";
            tablehead = tablehead + "<tr> <th width=80px>&nbsp;&nbsp;时 &nbsp; 间&nbsp;&nbsp;</th>";

            // Runs once, for one day. data-day carries the day of the month, and the label comes
            // from CldHelper.Week.
            for (int j = 0; j < 1; j++)
            {
                dtinit = dt.AddDays(j);

                tablehead = tablehead + "<th data-day=" + dtinit.Day.ToString() + ">" + CldHelper.Week(dtinit) + "</th>";
            }

            tablehead = tablehead + "</tr>";

            // The 8 + 5 rows match TimeColReation's cases 0 to 12.
            for (int j = 0; j < 8 + 5; j++)
            {
                tablehead = tablehead + "<tr><td class=_time>" + TimeColReation(j) + "</td>";

                for (int k = 1; k < 2; k++)
                {
                    tablehead = tablehead + " <td> </td> ";
                }
                tablehead = tablehead + "</tr>";
            }
            tablehead = tablehead + "</table>";

            lbl_table.Text = tablehead;
        }
        /// <summary>
        /// Index i maps to hour 8 + i for values 0 to 12, so 5 gives "13:00"; any other index gives
        /// an empty string.
        /// </summary>
        public string TimeColReation(int colIndex)
        {
            string v_time = "";
            switch (colIndex)
            {
                case 0: v_time = "8:00"; break;
                case 1: v_time = "9:00"; break;
                case 2: v_time = "10:00"; break;
                case 3: v_time = "11:00"; break;
                case 4: v_time = "12:00"; break;
                case 5: v_time = "13:00"; break;
                case 6: v_time = "14:00"; break;
                case 7: v_time = "15:00"; break;
                case 8: v_time = "16:00"; break;
                case 9: v_time = "17:00"; break;
                case 10: v_time = "18:00"; break;
                case 11: v_time = "19:00"; break;
                case 12: v_time = "20:00"; break;
                default: v_time = ""; break;
            }
            return v_time;
        }
    }
}
