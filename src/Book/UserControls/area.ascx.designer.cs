namespace Book.UserControls
{
    public partial class area
    {
        protected global::System.Web.UI.WebControls.Label lt_area;
        protected global::System.Web.UI.WebControls.DropDownList ddl_area;
    }
}
