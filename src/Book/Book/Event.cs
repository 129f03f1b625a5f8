/*
 * Plain data holder for one event: a numeric id, a name, start and end times, and a recurrence
 * string.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

    using DayPilot.Web.Ui.Events;
    namespace Book.Book
    {
        internal class Event
        {
            public int id;
            public string name;
            public DateTime eventstart;
            public DateTime eventend;
            public string recurrence;
        }
    }
