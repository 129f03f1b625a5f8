/*
 * Builds, for each resource type and area, a name-to-id list of the rooms, pcs or projectors the
 * current user may book. The list is kept in Session, so the query and role checks run once per
 * session for each type and area. IsCatEnabled2 decides access from a category's allowroles text.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Web;
using Book.BLL;

public class RoomHelper {

    public static Dictionary<string, string> GetAllRoom(string t, string aid)
    {
        string sql = "";
        // The key looks like "room_pc_3" for t "pc" and aid "3". A cached list, even an empty one,
        // is returned without querying, so role changes during the session are not seen.
        string key = "room_"+t+"_"+aid;
        Dictionary<string, string> roomlist = HttpContext.Current.Session[key] as Dictionary<string, string>;
        if (roomlist == null)
        {
            roomlist = new Dictionary<string, string>();

            if (t=="room")
            {
                // Room names carry the capacity, e.g. catname Hall with num 20 gives "Hall (20人)".
                // aid must parse as an int.
                sql = " select catname+' ('+convert(nvarchar(50),num)+'人)' as roomname,book_categories.id as roomid,allowroles from book_categories inner join book_category_area on book_categories.areaid=book_category_area.id  where cattype='room' and book_categories.areaid=" + int.Parse(aid).ToString() + " order by areaname asc, catname asc ";
            }

            if (t == "pc")
            {
                sql = "select catname  as roomname, book_categories.id as roomid, allowroles from book_categories inner join book_category_area on book_categories.areaid=book_category_area.id  where cattype='pc'  and book_categories.areaid=" + int.Parse(aid).ToString() + " order by areaname asc, catname asc ";
            }

            if (t == "projector")
            {
                sql = "select catname  as roomname,book_categories.id as roomid, allowroles from book_categories inner join book_category_area on book_categories.areaid=book_category_area.id  where cattype='projector'  and book_categories.areaid=" + int.Parse(aid).ToString() + " order by areaname asc, catname asc ";
            }
          
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
           
          
            string roomid = "0";
            string roomname = "";
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                roomid = dr["roomid"].ToString();
                roomname = dr["roomname"].ToString();
                if (IsCatEnabled2(dr["allowroles"].ToString()))
                {
                    // The list is keyed by display name, so two enabled categories with the same
                    // name in one area make Dictionary.Add throw ArgumentException.
                    roomlist.Add(roomname, roomid);
                }
            }
        }
        // The list is written back to Session on every call, including cache hits.
        HttpContext.Current.Session[key] = roomlist;
        return roomlist;
    }

    /// <summary>
    /// A value containing "all roles" opens the category to everyone; otherwise
    /// UserHelper.IsInAnyRoles decides for the current user. A DBNull value becomes an empty string
    /// through ToString.
    /// </summary>
    public static bool IsCatEnabled2(object catRole)
    {
        string roles = catRole.ToString();

        if (roles.ToLower().Contains("all roles"))
        {
            return true;
        }

        if (UserHelper.IsInAnyRoles(roles))
        {
            return true;
        }

        return false;
    }
}
