/*
 * Static helpers about the current user and about users who hold the audit or supporter roles. The
 * audit helpers return semicolon-joined values for use as recipient lists, while the supporter
 * helpers return DataSets. GetWxdw reads its list through Helper.GetCache under one fixed key.
 */
using System.Linq;
using System.Web;
using System.Data;
using Book.BLL;

public class U
{
    public static string MyRole
    {
        get { return UserHelper.MyRole; }
    }

    public static string MyId
    {
        get { return UserHelper.GetUserId.ToString(); }
    }

    //缺省审核者
    public static string  GetDefaultAuditUids()
    {
        
        // Lists users holding the audit role, each uid followed by ";". Two auditors give "a;b;"
        // with the trailing separator kept, and none gives "".
        DataSet ds = DBHelper.Instance.ExeDataSet
            (
            " select  distinct users_users.uid from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid \r\nwhere users_usersinroles.rolename='audit'   "

            );

        string r = "";
        foreach (DataRow dr in ds.Tables[0].Rows)
        {
            r= r + dr["uid"]+";";
        }

        return r;
    }

    //缺省审核者
    public static string GetDefaultAuditEmails()
    {

        // Same query shape as GetDefaultAuditUids but returns emails; a null email still adds a
        // bare ";".
        DataSet ds = DBHelper.Instance.ExeDataSet
            (
            " select  distinct users_users.email from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid \r\nwhere users_usersinroles.rolename='audit'   "

            );

        string r = "";
        foreach (DataRow dr in ds.Tables[0].Rows)
        {
            r = r + dr["email"] + ";";
        }

        return r;
    }
    //获取负责人
    public static DataSet GetSupporter()
    {
        // distinct applies to the whole selected row, so each user appears once unless their
        // status, username, name or tel differ between rows.
        DataSet ds = DBHelper.Instance.ExeDataSet
            (
            " select distinct status,username, users_users.uid, users_users.displayname,tel from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid where rolename='supporter'  "

            );
        return ds;
    }
    public static DataSet GetXjSupporter()
    {
        DataSet ds = DBHelper.Instance.ExeDataSet
            (
            " select distinct status,username, users_users.uid, users_users.displayname,tel from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid where rolename='xjsupporter'  "

            );
        return ds;
    }

    public static  DataSet GetWxdw()
    {
        string sql= " select distinct avtor,intro, users_users.uid, title, users_users.displayname,tel, status from users_users inner join users_usersinroles on users_users.uid=users_usersinroles.uid where rolename='supporter' order by title asc  ";
        // The list is cached under "supporter_list". The as cast gives null if that key holds
        // something other than a DataSet.
        DataSet ds = Helper.GetCache("supporter_list", sql) as DataSet;
        return ds;
    }

  
}
