/*
 * Searches users either in the application database or through ADHelper, chosen by Helper.IsUseAd,
 * and binds the matches to the repeater for that source. Bind runs on first load and on each
 * search click.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Book;



namespace Book.Book

{
    public partial class Searchusers : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!this.Page.IsPostBack)
            {
                this.Bind();
            }
        }


        public void Bind()
        {


            // With autoshow set to "0" and no search text, nothing is bound, so the lists start
            // empty until a term is entered.
            if (  this.hf_autoshow.Value == "0" && string.IsNullOrEmpty( this.txt_search.Text))
            {
                return; 
            }
 
             
            if (!Helper.IsUseAd)
            {
                this.pnl_ad.Visible = false;
                this.pnl_notad.Visible = true;

                DataSet ds = UsersHelper.GetAllUsers(this.txt_search.Text);

                this.rpt_notad.DataSource = ds;
                this.rpt_notad.DataBind();
            }
            else
            {
                // This branch leaves panel visibility as the markup sets it.
                this.rpt_ad.DataSource = ADHelper.SearchAdUsers(this.txt_search.Text);
                this.rpt_ad.DataBind();
            }
        }
 

        protected void btn_search_Click(object sender, EventArgs e)
        {
            this.Bind();
        }
    }
}
