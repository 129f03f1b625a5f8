/*
 * Plain holder for a room's id, its name and a count.
 */
namespace Book.BLL
{
    public class RoomInfo
    {
        public string roomid;
        public string roomname;
        public int count;
    }
}
