namespace Book.Book
{
    public partial class Chart
    {
        protected global::Book.UserControls.area area1;
    }
}
