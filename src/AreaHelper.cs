using System;
using System.Data;
using System.Web.UI.WebControls;
using Book.BLL;

public class AreaHelper
{
    public static DataSet GetArea()
    {
        return CategoryHelper.GetArea();
    }

    /// <summary>
    /// Lists the areas in ddl and selects the home area of the user (else the first).
    /// </summary>
    public static void InitArea(DropDownList ddl, int uid)
    {
        ddl.DataTextField = "areaname";
        ddl.DataValueField = "id";
        ddl.DataSource = GetArea();
        ddl.DataBind();
        ListItem li = ddl.Items.FindByValue(CategoryHelper.GetAidByUid(uid).ToString());
        if (li != null)
        {
            ddl.ClearSelection();
            li.Selected = true;
        }
    }
}
