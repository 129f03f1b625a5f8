namespace Book.Book
{
    public partial class AddBook
    {
        protected global::System.Web.UI.WebControls.HiddenField hf_myemail;
        protected global::System.Web.UI.WebControls.TextBox txt_intro;
        protected global::System.Web.UI.WebControls.TextBox txt_startdate;
        protected global::System.Web.UI.WebControls.DropDownList ddl_starttime;
        protected global::System.Web.UI.WebControls.DropDownList ddl_endtime;
        protected global::System.Web.UI.WebControls.CheckBoxList cb_other2;
        protected global::System.Web.UI.WebControls.TextBox txt_room;
        protected global::System.Web.UI.WebControls.TextBox txt_pc;
        protected global::System.Web.UI.WebControls.TextBox txt_projector;
        protected global::System.Web.UI.WebControls.CheckBoxList cb_other1;
        protected global::System.Web.UI.WebControls.TextBox txt_specialrequire;
        protected global::System.Web.UI.WebControls.TextBox txt_notice;
        protected global::System.Web.UI.WebControls.TextBox txt_contactname;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
        protected global::System.Web.UI.WebControls.TextBox txt_contactdept;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
        protected global::System.Web.UI.WebControls.TextBox txt_contacttel;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
        protected global::System.Web.UI.WebControls.TextBox txt_contactemail;
        protected global::System.Web.UI.WebControls.Button btn_add;
    }
}
