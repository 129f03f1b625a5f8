/*
 * Builds a repeat rule in a popup page and passes it to the parent page's setRule function through
 * a registered script. Saving parses the JSON in the Recurrence hidden field against a fixed start
 * time and encodes it, while deleting sends an empty rule. Both go through SetRule. Its script
 * also closes the popup, through the layer frame on desktop, or through the parent's popWinClose
 * element when the button's CommandArgument is "mobile".
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using System.Security.Cryptography;
using System.Net.Mail;
using DayPilot.Web.Ui.Recurrence;
namespace Book.Book
{
    public partial class AddBookOccur : Page
    {
        /// <summary>
        /// Only assigned here, so RecurrenceJson always renders the no-repeat rule.
        /// </summary>
        private  RecurrenceRule _rule = RecurrenceRule.NoRepeat;
        public string nextyear = "";
        public bool iseng = false;
        protected void Page_Load(object sender, EventArgs e)
        {
            iseng = LngHelper.IsEn;
            if (!IsPostBack)
            {
               
                // Set only on the first request; on postbacks it stays empty.
                nextyear = DateTime.Now.AddYears(1).ToString("yyyy-MM-dd");

                if (iseng)
                {
                    ButtonSave.Text = "Submit";
                    ButtonDel.Text = "Delete All Serial";
                }

               
            }
        }

        protected string RecurrenceJson
        {
            get { return _rule.ToJson(); }
        }

        //保存
        protected void ButtonSave_Click(object sender, EventArgs e)
        {
            string tip = Request["tip"];
         
           
            Event e1 = new Event();
            e1.name = TextBoxName.Text;
            e1.eventstart = Convert.ToDateTime("2012-1-1 8:00:00");
            e1.eventend = Convert.ToDateTime("2012-1-1 9:00:00");
            // Only the encoded rule leaves this method, so the fixed start and end times only
            // anchor the parse.
            e1.recurrence = DayPilot.Web.Ui.Recurrence.RecurrenceRule.FromJson("$$", e1.eventstart, Recurrence.Value).Encode();
            // A null encoding becomes an empty string, the same value the delete handler sends.
            string rec = e1.recurrence == null ? "" : e1.recurrence;
            SetRule(sender, rec, tip);
        }

        //删除全部：交给预定表单一个空规则
        protected void DelSave_Click(object sender, EventArgs e)
        {
            SetRule(sender, "", "");
        }

        //把规则交给预定表单并关闭窗口
        private void SetRule(object sender, string rec, string tip)
        {
            string scripts = "<script>parent.setRule('" + rec + "','" + HttpUtility.JavaScriptStringEncode(tip.Trim()) + "'); var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
            // Any other CommandArgument keeps the desktop script that closes the layer frame found
            // by window.name.
            if ((sender as Button).CommandArgument == "mobile")
            {
                    scripts = "<script>parent.setRule('" + rec + "','" + HttpUtility.JavaScriptStringEncode(tip.Trim()) + "'); parent.document.getElementById('popWinClose').click();  </script> ";
            }
          
            
            this.Page.RegisterClientScriptBlock("close", scripts);
        }

        }
    }
