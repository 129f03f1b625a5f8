/*
 * Shows the current user's entries in a DayPilot calendar. Bind reads the visible range from the
 * calendar, loads the entries through Logs.GetLogData and binds them. Navigate moves the start
 * date and rebinds; refresh and delete rebind. Edit, move and resize do nothing. BeforeEventRender
 * colors each entry by its first tag.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Book;

using DayPilot.Web.Ui;
using DayPilot.Web.Ui.Data;
using DayPilot.Web.Ui.Data.Events;
using DayPilot.Web.Ui.Enums;
using DayPilot.Web.Ui.Events;
using DayPilot.Web.Ui.Events.Bubble;
using DayPilot.Web.Ui.Events.Calendar;
using DayPilot.Web.Ui.Events.Contextmenus;
using DayPilot.Web.Ui.Events.Collapsing;
namespace Book.Book
{
    public partial class Calendar_My : Page
    {
        public int _uid = 0;
        public DataTable table = new DataTable();

        public string _sql = "";
        public string _username = "";
        public string _loginname = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            _uid = UserHelper.GetUserId;
            _username = UserHelper.GetUserName;
            _loginname = UserHelper.GetLoginName;
            // Set on every request so dates render in the zh-cn culture.
            this.Culture = "zh-cn";
            // Only the first load binds here; later reloads come through the calendar's commands.
            if (!Page.IsPostBack)
            {
                Bind();
            }
        }

        public void Bind()
        {
            // The query window is taken from the calendar itself, so the data matches the days on
            // screen.
            DateTime dtstart = DayPilotCalendar1.StartDate;
            int counts = DayPilotCalendar1.Days;

            table = Logs.GetLogData(_uid, _loginname, dtstart, counts).Tables[0];

            DayPilotCalendar1.DataSource = table;
            DayPilotCalendar1.DataBind();
            DayPilotCalendar1.Update();

        }


        protected void DayPilotCalendar1_EventDelete(object sender, DayPilot.Web.Ui.Events.EventDeleteEventArgs e)
        {
            Bind();
        }

        protected void DayPilotCalendar1_EventEdit(object sender, DayPilot.Web.Ui.Events.EventEditEventArgs e)
        {
        }

        protected void DayPilotCalendar1_EventMove(object sender, DayPilot.Web.Ui.Events.EventMoveEventArgs e)
        {
        }

        protected void DayPilotCalendar1_EventResize(object sender, DayPilot.Web.Ui.Events.EventResizeEventArgs e)
        {
        }


        protected void DayPilotCalendar1_Command(object sender, DayPilot.Web.Ui.Events.CommandEventArgs e)
        {
            switch (e.Command)
            {
                case "navigate":

                    // Only the start is applied; the calendar keeps its Days count, so the window
                    // length doesn't change.
                    DateTime start = (DateTime)e.Data["start"];
                    DateTime end = (DateTime)e.Data["end"];

                    DayPilotCalendar1.StartDate = start;

                    Bind();
                    break;

               
                case "refresh":
                    Bind();
                    break;
            }
        }

        protected void DayPilotCalendar1_BeforeEventRender(object sender, DayPilot.Web.Ui.Events.BeforeEventRenderEventArgs e)
        {

            // Entries with no tags keep the calendar's default colors.
            if (e.Tag.Count > 0)
            {
                // A first tag containing "内部" is drawn blue (#3399CC), and every other tagged
                // entry is drawn pink (#FF99CC).
                if (e.Tag[0].Contains("内部"))
                {
                    e.DurationBarColor = "#3399CC";
                    e.BorderColor = "#3399CC";
                    e.BackgroundColor = "#3399CC";
                    e.BackgroundColor = "#3399CC";
                }
                else
                {
                    e.DurationBarColor = "#FF99CC";
                    e.BorderColor = "#FF99CC";
                    e.BackgroundColor = "#FF99CC";
                    e.BackgroundColor = "#FF99CC";
                }

            }


           
        }

    }
}
