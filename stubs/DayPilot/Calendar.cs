// Stand-in for the DayPilot calendar controls: a table of the bound events a column a day, a date navigator and a menu of links for each day.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using DayPilot.Web.Ui.Events;

namespace DayPilot.Web.Ui
{
    /// <summary>
    /// Shows the events of DataSource from StartDate for Days days and keeps them across postbacks.
    /// Event editing, deleting, moving and resizing are not enabled, so their events are never raised.
    /// A postback argument, as "command" or "command|yyyy-MM-dd", raises Command with Data start (that
    /// date or StartDate) and end.
    /// </summary>
    public class DayPilotCalendar : WebControl, IPostBackEventHandler
    {
        /// <summary>
        /// The stub writes a plain HTML table on the server, with each day's events as text blocks
        /// in start order. DayPilot's calendar instead draws its grid in the browser with script
        /// and places events by time of day.
        /// </summary>
        public DayPilotCalendar() : base(HtmlTextWriterTag.Table) { }

        public event EventHandler<Events.CommandEventArgs> Command;

        public event EventHandler<BeforeEventRenderEventArgs> BeforeEventRender;

        public event EventHandler<EventDeleteEventArgs> EventDelete;

        public event EventHandler<EventEditEventArgs> EventEdit;

        public event EventHandler<EventMoveEventArgs> EventMove;

        public event EventHandler<EventResizeEventArgs> EventResize;

        public object DataSource { get; set; }

        public string DataStartField { get; set; }

        public string DataEndField { get; set; }

        public string DataTextField { get; set; }

        public string DataValueField { get; set; }

        /// <summary>Comma-separated fields that fill BeforeEventRenderEventArgs.Tag.</summary>
        public string DataTagFields { get; set; }

        /// <summary>The DayPilotMenu whose items each day's column links to.</summary>
        public string ContextMenuSelectionID { get; set; }

        public DateTime StartDate
        {
            get { object o = ViewState["StartDate"]; return o == null ? DateTime.Today : (DateTime)o; }
            set { ViewState["StartDate"] = value.Date; }
        }

        public int Days
        {
            get { object o = ViewState["Days"]; return o == null ? 1 : (int)o; }
            set { ViewState["Days"] = value; }
        }

        /// <summary>The page is drawn again after each postback, so there is nothing more to send.</summary>
        public void Update() { }

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            List<object[]> events = new List<object[]>();
            IEnumerable items = DataSource is IListSource ? ((IListSource)DataSource).GetList() : DataSource as IEnumerable;
            foreach (object item in items ?? new object[0])
            {
                BeforeEventRenderEventArgs args = new BeforeEventRenderEventArgs();
                foreach (string field in (DataTagFields ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                    args.Tag.Add(Convert.ToString(DataBinder.Eval(item, field.Trim())));
                if (BeforeEventRender != null)
                    BeforeEventRender(this, args);
                events.Add(new object[] { Convert.ToDateTime(DataBinder.Eval(item, DataStartField)), Convert.ToDateTime(DataBinder.Eval(item, DataEndField)),
                    Convert.ToString(DataBinder.Eval(item, DataTextField)), args.BackgroundColor, args.BorderColor, args.DurationBarColor });
            }
            events.Sort((a, b) => ((DateTime)a[0]).CompareTo((DateTime)b[0]));
            ViewState["Events"] = new ArrayList(events);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Page.ClientScript.GetPostBackEventReference(this, "");
        }

        protected override void RenderContents(HtmlTextWriter w)
        {
            ArrayList events = ViewState["Events"] as ArrayList ?? new ArrayList();
            DayPilotMenu menu = string.IsNullOrEmpty(ContextMenuSelectionID) ? null : NamingContainer.FindControl(ContextMenuSelectionID) as DayPilotMenu;
            w.Write("<tr>");
            for (int i = 0; i < Days; i++)
                w.Write("<th>" + StartDate.AddDays(i).ToString("yyyy-MM-dd ddd") + "</th>");
            w.Write("</tr><tr style=\"vertical-align:top\">");
            for (int i = 0; i < Days; i++)
            {
                DateTime day = StartDate.AddDays(i);
                w.Write("<td>");
                if (menu != null)
                    foreach (MenuItem item in menu.MenuItems)
                        w.Write("<a href=\"" + HttpUtility.HtmlAttributeEncode(string.Format(item.NavigateUrl, day.ToString("s"), day.AddDays(1).ToString("s"))) + "\">" + HttpUtility.HtmlEncode(item.Text) + "</a> ");
                foreach (object[] ev in events)
                {
                    if ((DateTime)ev[0] >= day.AddDays(1) || (DateTime)ev[1] <= day)
                        continue;
                    w.Write(string.Format("<div style=\"background:{0};border:1px solid {1};border-left:4px solid {2};margin:2px\">",
                        HttpUtility.HtmlAttributeEncode((string)ev[3]), HttpUtility.HtmlAttributeEncode((string)ev[4]), HttpUtility.HtmlAttributeEncode((string)ev[5])));
                    w.Write(((DateTime)ev[0]).ToString("HH:mm") + "-" + ((DateTime)ev[1]).ToString("HH:mm") + " " + HttpUtility.HtmlEncode((string)ev[2]) + "</div>");
                }
                w.Write("</td>");
            }
            w.Write("</tr>");
        }

        internal string Link(string argument, string html)
        {
            return "<a href=\"" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(this, argument)) + "\">" + html + "</a>";
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            string[] a = eventArgument.Split('|');
            DateTime start = a.Length > 1 ? DateTime.ParseExact(a[1], "yyyy-MM-dd", CultureInfo.InvariantCulture) : StartDate;
            if (Command != null)
                Command(this, new Events.CommandEventArgs(a[0], start, start.AddDays(Days)));
        }
    }

    /// <summary>A month of day links that send the bound calendar the command "navigate" for the chosen day.</summary>
    public class DayPilotNavigator : WebControl
    {
        public string BoundDayPilotID { get; set; }

        protected override void RenderContents(HtmlTextWriter w)
        {
            DayPilotCalendar calendar = NamingContainer.FindControl(BoundDayPilotID ?? "") as DayPilotCalendar;
            if (calendar == null)
                return;
            DateTime first = calendar.StartDate.AddDays(1 - calendar.StartDate.Day);
            w.Write(Link(calendar, first.AddMonths(-1), "&lt;&lt;") + " " + first.ToString("yyyy-MM") + " " + Link(calendar, first.AddMonths(1), "&gt;&gt;") + "<br/>");
            for (DateTime d = first; d.Month == first.Month; d = d.AddDays(1))
                w.Write(Link(calendar, d, d == calendar.StartDate ? "<b>" + d.Day + "</b>" : d.Day.ToString()) + (d.DayOfWeek == DayOfWeek.Saturday ? "<br/>" : " "));
        }

        private static string Link(DayPilotCalendar calendar, DateTime day, string html)
        {
            return calendar.Link("navigate|" + day.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), html);
        }
    }

    /// <summary>Menu items that the calendar shows in each day's column.</summary>
    [ParseChildren(true, "MenuItems")]
    public class DayPilotMenu : WebControl
    {
        private readonly List<MenuItem> _items = new List<MenuItem>();

        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        public List<MenuItem> MenuItems
        {
            get { return _items; }
        }

        protected override void Render(HtmlTextWriter writer) { }
    }

    /// <summary>NavigateUrl may hold {0} and {1}: the start and end of the day (yyyy-MM-ddTHH:mm:ss).</summary>
    public class MenuItem
    {
        public string Text { get; set; }

        public string NavigateUrl { get; set; }
    }
}
