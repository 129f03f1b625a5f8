namespace Book.Book
{
    public partial class Book
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.WebControls.Literal lbluser;
        protected global::System.Web.UI.WebControls.PlaceHolder pn3;
        protected global::System.Web.UI.WebControls.PlaceHolder ph_admin;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.ContentPlaceHolder cont_form;
    }
}
