namespace Book.Book
{
    public partial class Cld
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.Panel pnl;

        protected global::System.Web.UI.WebControls.Label Label2;

        protected global::System.Web.UI.WebControls.Label Label1;

        protected global::System.Web.UI.WebControls.DropDownList ddl_selectdays;

        protected global::System.Web.UI.HtmlControls.HtmlInputText TextBox1;

        protected global::System.Web.UI.WebControls.Button btn_pre;

        protected global::System.Web.UI.WebControls.Button Button1;

        protected global::System.Web.UI.WebControls.Button btn_next;

        protected global::DayPilot.Web.Ui.DayPilotCalendar dpl_day;
    }
}
