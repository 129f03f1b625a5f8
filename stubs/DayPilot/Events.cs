// Stand-in for the DayPilot event argument classes, and the namespaces the pages import.
using System;
using System.Collections.Generic;

namespace DayPilot.Web.Ui.Events
{
    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string command, DateTime start, DateTime end)
        {
            Command = command;
            Data = new Dictionary<string, object>();
            Data["start"] = start;
            Data["end"] = end;
        }

        public string Command { get; private set; }

        public Dictionary<string, object> Data { get; private set; }
    }

    public class BeforeEventRenderEventArgs : EventArgs
    {
        public BeforeEventRenderEventArgs()
        {
            Tag = new List<string>();
            DurationBarColor = "#3399CC";
            BorderColor = "#999999";
            BackgroundColor = "#FFFFFF";
        }

        public List<string> Tag { get; private set; }

        public string DurationBarColor { get; set; }

        public string BorderColor { get; set; }

        public string BackgroundColor { get; set; }
    }

    /// <summary>
    /// These stub arguments have empty bodies and carry no properties, unlike DayPilot's, whose
    /// delete, edit, move and resize event arguments describe the event being acted on, such as its
    /// id and times.
    /// </summary>
    public class EventDeleteEventArgs : EventArgs { }

    public class EventEditEventArgs : EventArgs { }

    public class EventMoveEventArgs : EventArgs { }

    public class EventResizeEventArgs : EventArgs { }
}

// The pages import these namespaces without using a type from them; each holds one type so the imports resolve.
namespace DayPilot.Web.Ui.Data.Events { internal class Namespace { } }
namespace DayPilot.Web.Ui.Enums { internal class Namespace { } }
namespace DayPilot.Web.Ui.Events.Bubble { internal class Namespace { } }
namespace DayPilot.Web.Ui.Events.Calendar { internal class Namespace { } }
namespace DayPilot.Web.Ui.Events.Contextmenus { internal class Namespace { } }
namespace DayPilot.Web.Ui.Events.Collapsing { internal class Namespace { } }
namespace DayPilot.Utils { internal class Namespace { } }
