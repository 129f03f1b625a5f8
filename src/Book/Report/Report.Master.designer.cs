namespace Book.Report
{
    public partial class Report
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.WebControls.Literal lbluser;

        protected global::System.Web.UI.WebControls.PlaceHolder pn3;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.ContentPlaceHolder cont_form;

        protected global::System.Web.UI.WebControls.Label lbl_copyright;
    }
}
