namespace Book.Book
{
    public partial class AddBookOccur
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.TextBox TextBoxName;

        protected global::System.Web.UI.WebControls.TextBox TextBoxStart;

        protected global::System.Web.UI.WebControls.TextBox TextBoxEnd;

        protected global::System.Web.UI.WebControls.HiddenField Recurrence;

        protected global::System.Web.UI.WebControls.Button ButtonSave;

        protected global::System.Web.UI.WebControls.Button ButtonDel;

        protected global::System.Web.UI.WebControls.HiddenField hf_roomid;
    }
}
