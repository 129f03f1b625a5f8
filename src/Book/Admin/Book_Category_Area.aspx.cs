/*
 * Manages the area rows of book_category_area from an admin page: it adds rows from the text
 * boxes, deletes rows whose ids arrive comma-separated in hf_ids, and marks one row as default
 * when the request carries t=set. Every write builds SQL in the shared sql field and runs it
 * through DBHelper.Instance.ExeNonquery, then rebinds the list. Postbacks drop the cached "area"
 * entry and rerun the client scripts.
 */
using System;
using System.Collections.Generic;
using System.Web.UI;
using System.Web.UI.WebControls;

using Book;


namespace Book.Admin
{
    public class Book_Category_Area : AdmBase
    {
        protected UpdatePanel pnl1;
        protected TextBox txt_areaname;
        protected RequiredFieldValidator RequiredFieldValidator1;
        protected TextBox txt_orderid;
        protected Button btn_add;
        protected UpdatePanel pnl2;
        protected Button btn_del;
        protected ListView lv_lists;
        protected SqlDataSource sds;

        private string sql = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            if (Request["t"] == "set")
            {
                // Two statements run in one batch: every row is cleared first, so at most the
                // given id keeps isdefault=1; int.Parse throws if id is missing or not numeric.
                sql = " update book_category_area  set isdefault=0 ; update book_category_area set isdefault=1 where id=" +
                      int.Parse(Request["id"]);
                DBHelper.Instance.ExeNonquery(sql);
                // Returning here skips the postback handling for this request.
                return;
            }

            if (Page.IsPostBack)
            {
                Cache.Remove("area");
                ScriptManager.RegisterStartupScript(this.Page, typeof(System.Web.UI.Page), "re_render", " chkAll(); renderStar(); reRender(); ", true);
                
            }
           

        }

        protected void btn_add_Click(object sender, EventArgs e)
        {
            int orderId;
            // A non-numeric order leaves the form as it is and inserts nothing.
            if (!int.TryParse(txt_orderid.Text, out orderId))
                return;
            // Doubling each single quote lets a name like O'Hare sit inside the N'...' literal;
            // the same text fills both areaname and areavalue.
            string areaName = (txt_areaname.Text ?? "").Replace("'", "''");
            sql = " insert into book_category_area (areaname,areavalue,orderid,isdefault) values(N'" + areaName
                + "','" + areaName + "'," + orderId + ",0) ";
            DBHelper.Instance.ExeNonquery(sql);
            txt_areaname.Text = "";
            pnl2.Update();
            lv_lists.DataBind();
        }

        protected void btn_del_Click(object sender, EventArgs e)
        {
            string ids = Request["hf_ids"];
            List<string> safeIds = new List<string>();
            // Example: "3, x,7" keeps 3 and 7; a null or empty value yields no ids, so nothing is
            // deleted.
            foreach (string part in (ids ?? "").Split(','))
            {
                int id;
                if (int.TryParse(part.Trim(), out id))
                    safeIds.Add(id.ToString());
            }
            if (safeIds.Count == 0)
                return;
            sql = " delete from book_category_area where id in (" + string.Join(",", safeIds) + ")";
            DBHelper.Instance.ExeNonquery(sql);
            lv_lists.DataBind();
        }

        protected void lb_update_order_Click(object sender, EventArgs e)
        {

        }

    }


}
