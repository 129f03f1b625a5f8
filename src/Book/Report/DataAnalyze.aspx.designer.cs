namespace Book.Report
{
    public partial class DataAnalyze
    {
        protected global::System.Web.UI.WebControls.DropDownList ddl_year;

        protected global::System.Web.UI.WebControls.DropDownList ddl_month;

        protected global::System.Web.UI.WebControls.HiddenField hf_roomids;

        protected global::System.Web.UI.WebControls.HiddenField hf_hours;

        protected global::System.Web.UI.WebControls.HiddenField hf_it;

        protected global::System.Web.UI.WebControls.HiddenField hf_admin;

        protected global::System.Web.UI.WebControls.HiddenField hf_other1_count;

        protected global::System.Web.UI.WebControls.HiddenField hf_other1_num;

        protected global::System.Web.UI.WebControls.HiddenField hf_other2_count;

        protected global::System.Web.UI.WebControls.HiddenField hf_other2_num;

        protected global::System.Web.UI.WebControls.Repeater rpt_room;

        protected global::System.Web.UI.WebControls.Repeater rpt_other1;

        protected global::System.Web.UI.WebControls.Repeater rpt_other2;
    }
}
