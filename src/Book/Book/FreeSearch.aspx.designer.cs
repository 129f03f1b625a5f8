namespace Book.Book
{
    public partial class FreeSearch
    {
        protected global::System.Web.UI.WebControls.TextBox txt_startdate;

        protected global::System.Web.UI.WebControls.DropDownList ddl_starttime;

        protected global::System.Web.UI.WebControls.DropDownList ddl_endtime;

        protected global::Book.UserControls.area area1;

        protected global::System.Web.UI.WebControls.CheckBox cb_hasprojector;

        protected global::System.Web.UI.WebControls.CheckBox cb_haspc;

        protected global::System.Web.UI.WebControls.CheckBox cb_hastc;

        protected global::System.Web.UI.WebControls.CheckBox cb_hasvtc;

        protected global::System.Web.UI.WebControls.CheckBox cb_prev1;

        protected global::System.Web.UI.WebControls.CheckBox cb_prev2;

        protected global::System.Web.UI.WebControls.Label lbl_num;

        protected global::System.Web.UI.WebControls.TextBox txt_num;

        protected global::System.Web.UI.WebControls.CheckBoxList cbl_place;

        protected global::System.Web.UI.WebControls.Button Button3;

        protected global::System.Web.UI.WebControls.GridView gv_list;
    }
}
