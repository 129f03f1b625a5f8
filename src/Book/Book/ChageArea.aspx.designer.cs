namespace Book.Book
{
    public partial class ChageArea
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.DropDownList ddl_area;
        protected global::System.Web.UI.WebControls.Button btn_save;
    }
}
