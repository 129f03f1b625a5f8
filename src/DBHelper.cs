/*
 * Each query method opens its own connection from the "connectionstring" setting, builds its
 * command with CreateCommand and closes the connection when done. ExeDataReader is the exception:
 * the returned reader owns the connection. Instance is one shared object with no state of its own,
 * so calls from any thread use it alike.
 */
using System;
using System.Data;
using System.Data.SqlClient;

/// <summary>
/// Runs SQL against the database of the connection string "connectionstring".
/// </summary>
public class DBHelper
{
    static DBHelper _instance = new DBHelper();

    public static DBHelper Instance
    {
        get { return _instance; }
    }

    /// <summary>
    /// The SqlParameter objects in p are changed in place: a null Value stays DBNull afterwards.
    /// Once added, they belong to this command's collection, so passing the same array to a second
    /// call makes ADO.NET throw.
    /// </summary>
    static SqlCommand CreateCommand(SqlConnection con, string sql, SqlParameter[] p)
    {
        SqlCommand cmd = new SqlCommand(sql, con);
        if (p != null)
        {
            foreach (SqlParameter parm in p)
            {
                // A null value would leave the parameter unsent; the database gets NULL instead.
                if (parm.Value == null)
                {
                    parm.Value = DBNull.Value;
                }
                cmd.Parameters.Add(parm);
            }
        }
        return cmd;
    }

    public DataSet ExeDataSet(string sql)
    {
        return ExeDataSet(sql, null);
    }

    /// <summary>
    /// One table for each result set of the batch.
    /// </summary>
    public DataSet ExeDataSet(string sql, SqlParameter[] p)
    {
        using (SqlConnection con = new SqlConnection(Helper.GetCon()))
        {
            DataSet ds = new DataSet();
            // Fill opens and closes the connection itself, so no Open call is needed here.
            new SqlDataAdapter(CreateCommand(con, sql, p)).Fill(ds);
            return ds;
        }
    }

    public int ExeNonquery(string sql)
    {
        return ExeNonquery(sql, null);
    }

    public int ExeNonquery(string sql, SqlParameter[] p)
    {
        using (SqlConnection con = new SqlConnection(Helper.GetCon()))
        {
            con.Open();
            // The number of rows affected, or -1 for statements that change no rows.
            return CreateCommand(con, sql, p).ExecuteNonQuery();
        }
    }

    public object ExeScalar(string sql)
    {
        return ExeScalar(sql, null);
    }

    public object ExeScalar(string sql, SqlParameter[] p)
    {
        using (SqlConnection con = new SqlConnection(Helper.GetCon()))
        {
            con.Open();
            // The first column of the first row; null when there are no rows, DBNull.Value when
            // that value is NULL.
            return CreateCommand(con, sql, p).ExecuteScalar();
        }
    }

    public SqlDataReader ExeDataReader(string sql)
    {
        return ExeDataReader(sql, null);
    }

    /// <summary>
    /// Closing the reader closes its connection.
    /// </summary>
    public SqlDataReader ExeDataReader(string sql, SqlParameter[] p)
    {
        SqlConnection con = new SqlConnection(Helper.GetCon());
        // If Open or ExecuteReader fails, no reader owns the connection, so it is closed here
        // before the exception goes on.
        try
        {
            con.Open();
            return CreateCommand(con, sql, p).ExecuteReader(CommandBehavior.CloseConnection);
        }
        catch
        {
            con.Close();
            throw;
        }
    }
}
