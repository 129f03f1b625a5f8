namespace Book.Book
{
    public partial class Details
    {
        protected global::System.Web.UI.WebControls.FormView FormView1;

        protected global::System.Web.UI.WebControls.PlaceHolder pl_cancel;
    }
}
