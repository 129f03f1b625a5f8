namespace Book.Report
{
    public partial class data_list
    {
        protected global::System.Web.UI.WebControls.Label lbl_yestoday;

        protected global::System.Web.UI.WebControls.Label lbl_today;

        protected global::System.Web.UI.WebControls.Label lbl_tomorroy;

        protected global::System.Web.UI.WebControls.Label lbl_today2;

        protected global::System.Web.UI.WebControls.Label lbl_today3;

        protected global::System.Web.UI.WebControls.HyperLink hl_yestoday;

        protected global::System.Web.UI.WebControls.HyperLink hl_today;

        protected global::System.Web.UI.WebControls.HyperLink hl_tomorroy;

        protected global::System.Web.UI.WebControls.HyperLink hl_today2;

        protected global::System.Web.UI.WebControls.HyperLink hl_today3;

        protected global::System.Web.UI.WebControls.GridView gv_lists;
    }
}
