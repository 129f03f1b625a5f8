namespace Book.Book
{
    public partial class AllBook
    {
        protected global::Book.UserControls.BookList BookList1;
    }
}
