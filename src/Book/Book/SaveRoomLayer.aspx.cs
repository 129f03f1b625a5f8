/*
 * Stores the layout JSON posted for an area, taken from the json and aid request values, into
 * book_roomlayer.
 */
using System;
using System.Data.SqlClient;

namespace Book.Book
{
    public partial class SaveRoomLayer : System.Web.UI.Page
	{
		 

		protected void Page_Load(object sender, EventArgs e)
		{
            string json = this.Request["json"];
            string aid = this.Request["aid"];

            SqlParameter[] sp = new SqlParameter[]
            {
                new SqlParameter("@json", json),
                new SqlParameter("@aid", aid)
            };

            // Inserts a row when the area has none and otherwise overwrites its json, so saving
            // through this page keeps one row per area.
            DBHelper.Instance.ExeNonquery("" +
@" if (not exists( select * from book_roomlayer where aid=@aid))
         begin 
           insert into book_roomlayer(aid,json) values (@aid, @json)
         end 
         else 
           begin update book_roomlayer set json=@json where aid=@aid
         end", sp); 

  
		}

    


	}
}
