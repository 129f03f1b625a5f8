/*
 * Reads and writes the area and resource tables behind the booking pages. Per-area resource lists
 * and the PC and projector totals go through Helper.GetCache under a fixed or derived key, while
 * the by-type list and both inserts go straight to DBHelper.Instance with SQL parameters. Two role
 * checks turn a resource's allowed-roles value into either a bool or an HTML attribute fragment,
 * and both consult UserHelper.IsInAnyRoles unless the value mentions all roles. GetAidByUid maps a
 * user id to its area id and falls back to 0.
 */
using System;
using System.Linq;
using System.Web;

namespace Book.BLL
{
    public class CategoryHelper
    {
        /// <summary>
        /// Returns every area ordered by orderid, cached under the single key "area"; the as-cast
        /// yields null if the cache hands back anything other than a DataSet.
        /// </summary>
        public static System.Data.DataSet GetArea()
        {
            string cachekey = "area";
            string sql = "select id, areaname from book_category_area order by orderid asc";
            return Helper.GetCache(cachekey, sql) as System.Data.DataSet;
        }



        /// <summary>
        /// 根据区域的id，获取该区域的类型为type的资源
        /// </summary>
        /// <param name="areaid">区域id</param>
        /// <param name="type">Room,Pc, Projector ...</param>
        /// <returns></returns>
        static System.Data.DataSet GetCategory(int areaid, string type)
        {
            // Each area and type pair gets its own cache entry, so lists for different areas never
            // overwrite each other; e.g. areaid 3 with type "room" gives the key "area_3_room".
            string cachekey = "area_" + areaid.ToString() + "_" + type;

            // Only rows with isdelete=0 are listed. The type is placed inside quotes in the SQL
            // text, and the shown callers pass only the literals room, pc and projector.
            string sql = "select * from book_categories where areaid=" + areaid.ToString() + " and cattype='"+type+"' and isdelete=0 order by orderid asc ";

            return Helper.GetCache(cachekey,sql) as System.Data.DataSet;
        }


        public static System.Data.DataSet GetRoom(int areaid)
        {
            return GetCategory(areaid, "room");
        }

        public static System.Data.DataSet GetPc(int areaid)
        {
            return GetCategory(areaid, "pc");
        }

        public static System.Data.DataSet GetProjector(int areaid)
        {
            return GetCategory(areaid, "projector");
        }

        /// <summary>
        /// 获取所有区域中类型为cattype的资源
        /// </summary>
        public static System.Data.DataSet GetCategoryBycattype(string cattype)
        {
            // This query is not cached and not limited to one area. The type is bound as @cattype,
            // and soft-deleted rows are left out.
            return DBHelper.Instance.ExeDataSet("select * from book_categories where cattype=@cattype and isdelete=0 order by orderid asc",
                new System.Data.SqlClient.SqlParameter[] { new System.Data.SqlClient.SqlParameter("@cattype", cattype) });
        }


        /// <summary>
        /// 获取Pc的总数
        /// </summary>
        /// <returns></returns>
        public static string GetTotalPc()
        {
            string cachekey = "totalpc";
            // The inner join counts only PCs whose areaid matches an existing area row, so a PC
            // pointing at a missing area is not in the total.
            string sql = @"select COUNT(*) from book_categories inner join book_category_area on
book_categories.areaid=book_category_area.id where cattype='pc' and book_categories.isdelete=0 ";
            // COUNT(*) always returns exactly one row, so cell [0][0] of the first table holds the
            // total, returned as text.
            return (Helper.GetCache(cachekey, sql) as System.Data.DataSet).Tables[0].Rows[0][0].ToString() ;
        }


        /// <summary>
        ///  获取投影仪的总数
        /// </summary>
        /// <returns></returns>
        public static string GetTotalProjector()
        {
            // Same shape as GetTotalPc with cattype projector and its own cache key, so the two
            // totals are cached independently.
            string cachekey = "totalprojector";
            string sql = @"select COUNT(*) from book_categories inner join book_category_area on
book_categories.areaid=book_category_area.id where cattype='projector' and book_categories.isdelete=0 ";
            return (Helper.GetCache(cachekey, sql) as System.Data.DataSet).Tables[0].Rows[0][0].ToString();
        }


        /// <summary>
        ///  不抛异常
        /// </summary>
        /// <param name="catRole"></param>
        /// <returns></returns>
        public static bool IsCatEnabled2(object catRole)
        {
            // catRole must be non-null, since ToString is called on it before any check.
            string role = catRole.ToString();

            // The match is a case-insensitive substring test, so a value such as "All Roles;Admin"
            // enables the resource for everyone without looking at the user's roles.
            if (role.ToLower().Contains("all roles"))  //有些角色是空的，是为了后期方便扩展【IT资源和行政】
            {
                return true;
            }

            if (UserHelper.IsInAnyRoles(role))
            {
                return true;
            }

            return false;
        }




        /// <summary>
        /// 不抛异常
        /// </summary>
        /// <param name="catRole"></param>
        /// <returns></returns>
        public static string IsCatEnabled(object catRole)
        {
            // Same rule as IsCatEnabled2, but the result is meant to be inlined into markup: an
            // empty string when allowed, otherwise the disabled attribute text.
            string role = catRole.ToString();

            if (role.ToLower().Contains("all roles"))
            {
                return "";
            }

            if (UserHelper.IsInAnyRoles(role))
            {
                return "";
            }

            return " disabled='disabled' ";
        }




        /// <summary>
        /// 获取用户所在的aid
        /// </summary>
        /// <returns></returns>
        public static int GetAidByUid(int uid)
        {
            string sql = @"select aid from  book_category_area inner join users_users on book_category_area.id=users_users.aid where uid=" + uid.ToString();
            Object o = DBHelper.Instance.ExeScalar(sql);
            // A user without a matching area row gives null, DBNull is treated the same way, and
            // both map to area 0.
            if ((o == null) || (o == DBNull.Value))
            {
                return 0;
            }
            else
            {
                return int.Parse(o.ToString());
            }
        }





        /// <summary>
        /// 添加指定区域的资源
        /// </summary>
        /// <param name="catname">资源名</param>
        /// <param name="orderid">排序</param>
        /// <param name="roles">可使用的角色</param>
        /// <param name="cattype">类型</param>
        public static void InsertCategory(string catname, string orderid, string roles, string cattype, int areaid)
        {
            string sql = " insert into book_categories (catname,orderid,allowroles,cattype,areaid) "
               + "values(@catname,@orderid,@allowroles,@cattype,@areaid) ";

            // orderid arrives as text and int.Parse runs while the parameters are built, so a
            // non-numeric value throws FormatException before any insert is sent.
            System.Data.SqlClient.SqlParameter[] ps = new System.Data.SqlClient.SqlParameter[]
            {
                new System.Data.SqlClient.SqlParameter("@catname",catname),
                new System.Data.SqlClient.SqlParameter("@orderid",int.Parse(orderid)),
                new System.Data.SqlClient.SqlParameter("@allowroles",roles),
                new System.Data.SqlClient.SqlParameter("@cattype",cattype),
                new System.Data.SqlClient.SqlParameter("@areaid",areaid),

            };

            DBHelper.Instance.ExeNonquery(sql, ps);
        }


        /// <summary>
        /// 添加回程资源
        /// </summary>
        /// <param name="catname"></param>
        /// <param name="orderid"></param>
        /// <param name="roles"></param>
        /// <param name="cattype"></param>
        /// <param name="hasprojector"></param>
        /// <param name="haspc"></param>
        /// <param name="hastc"></param>
        /// <param name="num"></param>
        /// <param name="prev1"></param>
        /// <param name="prev2"></param>
        public static void InsertCategory(string catname, string orderid, string roles, string cattype, string hasprojector, string haspc, string hastc, string hasvtc, int num, string prev1, string prev2, int areaid)
        {
            // Fuller insert for resources that carry equipment flags, a num value and prev1 and
            // prev2. Every value is bound as a parameter, and the has* flags are passed as the
            // strings given.
            string sql = @" insert into book_categories (catname,orderid,allowroles,cattype,hasprojector,haspc,hastc,hasvtc,num,prev1, prev2, areaid)
            values(@catname,@orderid,@allowroles,@cattype,@hasprojector,@haspc,@hastc,@hasvtc,@num,@prev1,@prev2, @areaid) ";

            System.Data.SqlClient.SqlParameter[] ps = new System.Data.SqlClient.SqlParameter[]
            {
                new System.Data.SqlClient.SqlParameter("@catname",catname),
                new System.Data.SqlClient.SqlParameter("@orderid",int.Parse(orderid)),
                new System.Data.SqlClient.SqlParameter("@allowroles",roles),
                new System.Data.SqlClient.SqlParameter("@cattype",cattype),
                 new System.Data.SqlClient.SqlParameter("@hasprojector",hasprojector),
                new System.Data.SqlClient.SqlParameter("@haspc",haspc),
                new System.Data.SqlClient.SqlParameter("@hastc",hastc),
                new System.Data.SqlClient.SqlParameter("@hasvtc",hasvtc),
                new System.Data.SqlClient.SqlParameter("@num",num),
                new System.Data.SqlClient.SqlParameter("@prev1",prev1),
                new System.Data.SqlClient.SqlParameter("@prev2",prev2),
                new System.Data.SqlClient.SqlParameter("@areaid",areaid),


            };

            DBHelper.Instance.ExeNonquery(sql, ps);
        }



    }
}
