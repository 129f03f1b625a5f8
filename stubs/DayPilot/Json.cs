// Stand-in for the DayPilot JSON writer: hands on to the framework's JavaScriptSerializer.
using System.Web.Script.Serialization;

namespace DayPilot.Web.Ui.Json
{
    public static class SimpleJsonSerializer
    {
        public static string Serialize(object o)
        {
            return new JavaScriptSerializer().Serialize(o);
        }
    }
}
