namespace Book.Book
{
    public partial class Recurring
    {
        protected global::System.Web.UI.WebControls.GridView gv_rec;
        protected global::System.Web.UI.WebControls.SqlDataSource SqlDataSource1;
    }
}
