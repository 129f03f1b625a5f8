namespace Book.Book
{
    public partial class Default
    {
        protected global::System.Web.UI.WebControls.PlaceHolder pnl_area;

        protected global::System.Web.UI.WebControls.Literal lt_area;
    }
}
