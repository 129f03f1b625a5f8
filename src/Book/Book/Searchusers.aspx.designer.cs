namespace Book.Book
{
    public partial class Searchusers
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
        protected global::System.Web.UI.WebControls.HiddenField hf_autoshow;
        protected global::System.Web.UI.WebControls.TextBox txt_search;
        protected global::System.Web.UI.WebControls.Button btn_search;
        protected global::System.Web.UI.WebControls.Panel pnl_notad;
        protected global::System.Web.UI.WebControls.Repeater rpt_notad;
        protected global::System.Web.UI.WebControls.Panel pnl_ad;
        protected global::System.Web.UI.WebControls.Repeater rpt_ad;
        protected global::System.Web.UI.WebControls.TextBox txt_emails;
    }
}
