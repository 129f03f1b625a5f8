/*
 * Handles a popup upload form. On click it checks the file's extension against a configured list
 * and stores the file through AppHelper.SaveFile. It then answers with a script that passes the
 * saved path and the original name to AddAttach in the opener window and closes the popup.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.IO;

public class SimlpeUploadFile : System.Web.UI.Page
{
    protected HtmlForm form1;
    protected FileUpload f;
    protected Button Button1;
    protected TextBox TextBox1;

    protected void Page_Load(object sender, EventArgs e)
    {

    }

    protected void Button1_Click(object sender, EventArgs e)
    {
        //保存文件到磁

        string filename = Path.GetFileName(f.PostedFile.FileName);

        // Gives the lower-cased extension with its dot, e.g. ".PDF" becomes ".pdf". The check
        // below is a substring test against the configured text.
        string s_fileextension = Path.GetExtension(f.FileName).ToLower();

        string allowExt = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/allow_ext.xml"), "allow_ext").ToString();
        //执行文件类型过滤
        if (!allowExt.Contains(s_fileextension))
        {
            Helper.Result(this, "禁止上传" + s_fileextension + "类型的文件");
            return;
        }

        string pathname = AppHelper.SaveFile(f);


        string js = "";
        string sj = DateTime.Now.ToString("yyMMddHHmmss");
        // The name uses a second-resolution timestamp, div_ plus 12 digits, so two uploads within
        // the same second get the same name.
        string divname = "div_" + sj;

        // cid and the file name are JavaScript-string encoded because they sit inside
        // single-quoted literals in the script.
        string cid = HttpUtility.JavaScriptStringEncode(Request.QueryString["cid"]); 

        js = "window.opener.AddAttach('" + cid + "','" + divname + "','" + pathname + "','" + HttpUtility.JavaScriptStringEncode(filename) + "'); self.close();";

        this.Page.RegisterStartupScript("uploads", "<script>" + js + "</script>");

    }



}
