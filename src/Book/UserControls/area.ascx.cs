/*
 * Area picker control. On first load it binds ddl_area to CategoryHelper.GetArea and preselects
 * the current user's area. Each change of the dropdown is passed on to the host as the AreaChanged
 * event.
 */
using System;
using System.Data;

using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Book.BLL;
namespace Book.UserControls
{
    public partial class area : System.Web.UI.UserControl
    {

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                DataSet ds = CategoryHelper.GetArea();

                ddl_area.DataTextField = "areaname";
                ddl_area.DataValueField = "id";
                ddl_area.DataSource = ds;
                ddl_area.DataBind();
                try
                {
                    int aid = CategoryHelper.GetAidByUid(UserHelper.GetUserId);
                    // FindByValue returns null when the user's area is not in the list, and the
                    // catch then falls back to the first item.
                    this.ddl_area.Items.FindByValue(aid.ToString()).Selected = true; 
                }
                catch { ddl_area.SelectedIndex = 0; }

            }
        }




        public delegate void AreaChangedHandler(System.Object sender, EventArgs e);



        public event AreaChangedHandler AreaChanged;



        protected void ddl_area_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.OnAreaChanged(e);
        }

        protected void OnAreaChanged(EventArgs e)
        {
            // With no subscribers, the change is ignored.
            if (AreaChanged != null)
            {
                AreaChanged(this,e);
                
            }
        }

      
    }
}
