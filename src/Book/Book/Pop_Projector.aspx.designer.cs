namespace Book.Book
{
    public partial class Pop_Projector
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.DropDownList ddl_area;
        protected global::System.Web.UI.WebControls.GridView gv_pc;
    }
}
