/*
 * Provides static helpers for the booking pages: a role check cached in the session, weekday
 * labels, feature switches read from app_data/tool.xml, normalization of e-mail lists, status
 * icons, and builders that fill Web Forms tables and lists. Helpers that read the database or XML
 * read it again on every call, and only canRpt keeps state in the session. BindCat combines the
 * room labels from RoomProperty.xml, the category rows and the current user's roles to decide
 * which list items can be clicked.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Text;
using System.Security.Cryptography;
using System.Net.Mail;
using System.Net.Mime;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Book.BLL
{
    public class BookHelper
    {
        /// <summary>
        /// Returns "1" if the user holds the repeat or administrators role and "0" otherwise, and
        /// queries only when the session holds no value yet. The session key does not include uid,
        /// so within one session the first answer is returned for any uid passed later.
        /// </summary>
        public static string canRpt(int uid)
        {
            string result = System.Web.HttpContext.Current.Session["canRpt"] as string;
            if (string.IsNullOrEmpty(result))
            {
                int i = int.Parse(DBHelper.Instance.ExeScalar(" select COUNT(*) from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid where (rolename='repeat' or rolename='administrators') and users_users.uid=" + uid).ToString());
                if (i > 0)
                {
                    result = "1";
                    System.Web.HttpContext.Current.Session["canRpt"] = result;
                }
                else
                {
                    result = "0";
                    System.Web.HttpContext.Current.Session["canRpt"] = result;
                }
            }
            return result;
        }


        /// <summary>
        /// DayOfWeek runs from Sunday = 0 to Saturday = 6, which matches the order of both arrays.
        /// A Monday therefore indexes 1 and yields "Mon" when LngHelper.IsEn is set, or the Chinese
        /// Monday label otherwise.
        /// </summary>
        public static string Week(DateTime dt)
        {
            string[] weekCh = { "周日", "周一", "周二", "周三", "周四", "周五", "周六" };
            string[] weekEn = { "Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat" };
            string week = weekCh[Convert.ToInt32(dt.DayOfWeek)];
            if (LngHelper.IsEn)
            {
                week = weekEn[Convert.ToInt32(dt.DayOfWeek)];
            }
            return week;
        }
        /// <summary>
        /// Appends numrows rows of numcells cells after any rows tb already has, each cell holding
        /// a new TextBox 110 wide; a count of zero or less adds nothing.
        /// </summary>
        public static void GenerateTable(int numrows, int numcells, HtmlTable tb)
        {
            for (int i = 0; i < numrows; i++)
            {
                HtmlTableRow r = new HtmlTableRow();
                for (int j = 0; j < numcells; j++)
                {
                    HtmlTableCell c = new HtmlTableCell();
                    TextBox t = new TextBox();
                    t.Width = 110;
                    c.Controls.Add(t);
                    r.Cells.Add(c);
                }
                tb.Rows.Add(r);
            }
        }
        /// <summary>
        /// Adds one list item per department, ordered by orderid, using the name as both rel and
        /// link text. It appends to lb_dept.Text, so a second call repeats the list.
        /// </summary>
        public static void SetPopDept(Literal lb_dept)
        {
            DataSet ds = DBHelper.Instance.ExeDataSet(" select catname from users_dept order by orderid asc");
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                lb_dept.Text += "    <li><a href=# rel=" + dr["catname"] + ">" + dr["catname"] + "</a></li>";
            }
        }
        /// <summary>
        /// Reads app_data/tool.xml on every call. Only the exact value "0" turns a feature off, so
        /// any other value, such as "1" or "no", leaves it on.
        /// </summary>
        private static bool getToolConfig(string key)
        {
            if (Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/tool.xml"), key).ToString() == "0")
            {
                return false;
            }
            return true;
        }
        public static bool EnableWebMgrFile()
        {
            return getToolConfig("enableWebMgrFile");
        }
        public static bool EnableWebMgrDatabase()
        {
            return getToolConfig("enableWebMgrDatabase");
        }
        public static bool EnableResetPassword()
        {
            return getToolConfig("enableResetPassword");
        }
        public static bool EnableFormExternal
        {
            get { return getToolConfig("enableFormExternal"); }
        }
        public static bool EnableForm3Part
        {
            get { return getToolConfig("enableForm3Part"); }
        }
        public static bool EnableFormAttach
        {
            get { return getToolConfig("enableFormAttach"); }
        }
        public static bool EnableFormRecycle
        {
            get { return getToolConfig("enableFormRecycle"); }
        }
        /// <summary>
        /// Reads the same enableFormRecycle key as EnableFormRecycle, so the two always agree.
        /// </summary>
        public static bool isRec
        {
            get { return getToolConfig("enableFormRecycle"); }
        }
        public static string FormatEmail(string email)
        {
            if (string.IsNullOrEmpty(email))
            {
                return "";
            }
            string result = "";
            email = email.Replace("，", ";").Replace("；", ";").Replace(",", ";").Trim();
            string[] emails = email.Split(';');
            int length = emails.Length;
            for (int i = 0; i < length; i++)
            {
                if (emails[i].Contains("@") && emails[i].Contains(".") && !(";" + result).ToLower().Contains((";" + emails[i] + ";").ToLower()))
                {
                    result += emails[i] + ";";
                }
            }
            // Also runs when no entry was kept, so input without a valid address returns ";"
            // rather than "".
            if (!result.EndsWith(";"))
            {
                result += ";";
            }
            return result;
        }
        /// <summary>
        /// Discards any buffered output and registers a script for a page running inside a DayPilot
        /// modal. The script stores result, serialized as JSON, on parent.DayPilot.ModalStatic and
        /// hides the dialog; without such a parent it does nothing. The key "close" stops a second
        /// call in the same request from adding a second block.
        /// </summary>
        public static void Close(System.Web.UI.Page page, object result)
        {
            page.Response.ClearContent();

            StringBuilder sb = new StringBuilder();
            sb.Append("<script type='text/javascript'>");
            sb.Append("if (parent && parent.DayPilot && parent.DayPilot.ModalStatic) {");
            sb.Append("parent.DayPilot.ModalStatic.result = " + DayPilot.Web.Ui.Json.SimpleJsonSerializer.Serialize(result) + ";");
            sb.Append("if (parent.DayPilot.ModalStatic.hide) parent.DayPilot.ModalStatic.hide();");
            sb.Append("}");
            sb.Append("</script>");

            page.RegisterClientScriptBlock("close", sb.ToString());
        }
        public static int GetMaxDay()
        {

            return -1;
        }
        /// <summary>
        /// Maps a status code to an icon tag: "1" gives green, "2" or "4" gives red, and "3" or "5"
        /// gives yellow. Any other value, including null, yields an empty string.
        /// </summary>
        public static string FormatEnum(string status)
        {
            //1：正常 2：已取消 3：变更过

            if (status == "1")
            {
                return "<img src='../images/green.jpg' title='正常' border=0px>";
            }
            else if (status == "2" || status == "4")
            {
                return "<img src='../images/red.jpg' title='已经取消' border=0px>";
            }
            else if (status == "3" || status == "5")
            {
                return "<img src='../images/yellow.jpg' title='已经更新' border=0px>";
            }
            return "";
        }
        /// <summary>
        /// Adds one item to cb for each category of cattype returned by CategoryHelper, including
        /// categories the user may not use. Only a category whose allowroles contains "all roles"
        /// in any case, or one for which UserHelper.IsInAnyRoles is true, is enabled and given an
        /// IsFree(id,"cattype") click handler.
        /// </summary>
        public static void BindCat(ListControl cb, string cattype)
        {
            // The labels are read once per call, before the loop, even when cattype is not "room".
            DataTable dtprop = Helper.ReadConfigXml("~/app_data/RoomProperty.xml");

            string hp = Helper.ReadConfigValue(dtprop, "hasproject").ToString();
            string hpc = Helper.ReadConfigValue(dtprop, "haspc").ToString();
            string htc = Helper.ReadConfigValue(dtprop, "hastc").ToString();
            string hvtc = Helper.ReadConfigValue(dtprop, "hasvtc").ToString();
            string num = Helper.ReadConfigValue(dtprop, "num").ToString();
            string p1 = Helper.ReadConfigValue(dtprop, "prev1").ToString();
            string p2 = Helper.ReadConfigValue(dtprop, "prev2").ToString();

            string roomname = "";
            string roomid = "";
            foreach (DataRow dr in CategoryHelper.GetCategoryBycattype(cattype).Tables[0].Rows)
            {
                ListItem li = new ListItem();
                roomname = dr["catname"].ToString();
                roomid = dr["id"].ToString();
                string allowroles = dr["allowroles"].ToString();
                if (cattype == "room")
                {
                    // Each equipment flag equal to "1" adds its label followed by ";&nbsp;&nbsp;",
                    // and the num label and the value come last. A room with only a projector and
                    // num 10 reads name + " " + hp + ";&nbsp;&nbsp;" + num + "10".
                    string tag = " ";
                    if (dr["hasprojector"].ToString() == "1")
                    {
                        tag += hp + ";&nbsp;&nbsp;";
                    }
                    if (dr["haspc"].ToString() == "1")
                    {
                        tag += hpc + ";&nbsp;&nbsp;";
                    }
                    if (dr["hastc"].ToString() == "1")
                    {
                        tag += htc + ";&nbsp;&nbsp;";
                    }
                    if (dr["hasvtc"].ToString() == "1")
                    {
                        tag += hvtc + ";&nbsp;&nbsp;";
                    }
                    if (dr["prev1"].ToString() == "1")
                    {
                        tag += p1 + ";&nbsp;&nbsp;";
                    }
                    if (dr["prev2"].ToString() == "1")
                    {
                        tag += p2 + ";&nbsp;&nbsp;";
                    }

                    tag += num + dr["num"];
                    li.Text = roomname + tag;
                }
                else
                {
                    li.Text = roomname;
                }
                li.Value = roomid;
                // Every item starts disabled, and only the two branches that grant access enable
                // it; a denied item is still listed but has no click handler.
                li.Enabled = false;
                if (allowroles.ToLower().Contains("all roles"))
                {
                    li.Attributes.Add("onclick", "IsFree(" + roomid + ",\"" + cattype + "\")");
                    li.Enabled = true;
                    cb.Items.Add(li);
                }
                else
                {
                    if (UserHelper.IsInAnyRoles(allowroles))
                    {
                        li.Attributes.Add("onclick", "IsFree(" + roomid + ",\"" + cattype + "\")");
                        li.Enabled = true;
                        cb.Items.Add(li);
                    }
                    else
                    {
                        li.Enabled = false;
                        cb.Items.Add(li);
                    }
                }
            }
        }
    }
}
