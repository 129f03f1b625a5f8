/*
 * Returns a JSON array of {roomname, roomid} for the items of one kind in area aid that are free
 * between start and end. The kind is given by t as "room", "pc" or "projector". It fetches all
 * active overlapping bookings in the area in one query, filters them per candidate item by the
 * matching id column, and keeps the item when MOService.ValidDateIsOk accepts the filtered rows.
 */
namespace Book.m
{
	using global::Book.BLL;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Text;
	using System.Web;
	using System.Web.Script.Serialization;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class ajax_get_available_room : System.Web.UI.Page, IRequiresSessionState
	{
		/// <summary>
		/// The field names become the property names in the JSON output.
		/// </summary>
		public class RoomInfo
		{
			public string roomname;

			public string roomid;
		}

		protected void Page_Load(object sender, EventArgs e)
		{
			DateTime bookdatestart = DateTime.Parse(base.Server.UrlDecode(base.Request["start"]));
			DateTime bookdateend = DateTime.Parse(base.Server.UrlDecode(base.Request["end"]));
			string xname = base.Request["t"];
			string aid = base.Request["aid"];
			Dictionary<string, string> room = RoomHelper.GetAllRoom(xname, aid);
			string roomId = "";
			string roomName = "";
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			sb.AppendLine("declare @start datetime");
			sb.AppendLine("declare @end datetime");
			// The parsed times are embedded as text using DateTime.ToString() under the current
			// culture.
			sb.AppendLine("set @start='" + bookdatestart.ToString() + "'");
			sb.AppendLine("set @end='" + bookdateend.ToString() + "'");
			sb.AppendLine("select begintime,endtime ,roomid ,roomname, pcid,pcname, projectorid, projectorname from book_booklist where aid=" + int.Parse(aid).ToString() + " and   ");
			// Two ranges overlap unless one ends at or before the other begins. A booking from
			// 09:00 to 10:00 therefore does not block a request from 10:00 to 11:00.
			sb.AppendLine(" (not (@end<=begintime or @start>=endtime) ) and (process=1 or process=3 or process=5) ");
			DataTable table = DBHelper.Instance.ExeDataSet(sb.ToString()).Tables[0];
			ArrayList arrayList = new ArrayList();
			foreach (KeyValuePair<string, string> kv in room)
			{
                //kv.Value 为房间的ID
				roomId = kv.Value;
                //kv.Key为房间的名称
				roomName = kv.Key;
				// A new view per item keeps filters from carrying over. If t is not one of the
				// three kinds, no filter is set and every overlapping booking is checked.
				DataView dataView = new System.Data.DataView(table);
				if (xname == "room")
				{
					dataView.RowFilter = "roomid='" + roomId + "'";
				}
				if (xname == "pc")
				{
					dataView.RowFilter = "pcid='" + roomId + "'";
				}
				if (xname == "projector")
				{
					dataView.RowFilter = "projectorid='" + roomId + "'";
				}
				DataTable table2 = dataView.ToTable();
				if (MOService.ValidDateIsOk(bookdatestart, bookdateend, table2))
				{
					ajax_get_available_room.RoomInfo roomInfo = new ajax_get_available_room.RoomInfo();
					roomInfo.roomname = roomName;
					roomInfo.roomid = roomId;
					arrayList.Add(roomInfo);
				}
			}
			// With no free items the output is [].
			JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
			base.Response.Write(javaScriptSerializer.Serialize(arrayList));
		}
	}
}
