/*
 * Admin maintenance actions. One saves the "alwaysentto" web.config setting. One backs up the
 * database to ../dbback. One deletes bookings older than a given number of years. One empties the
 * temp folder. One truncates every user table not named in app_data/keep_db.txt. One replays
 * app_data/<database>.sql batch by batch.
 */
namespace Helpdesk.Admin
{
    using System;
    using System.Data.SqlClient;
    using System.IO;
    using System.Text;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    public class DB_Tool : AdmBase
    {
        protected Button btn_back;
        protected Button btn_del;
        protected Button btn_install;
        protected TextBox txt_year;
        protected System.Web.UI.WebControls.Button btn_clear2;
        protected System.Web.UI.WebControls.Button btn_clear;
        protected TextBox txt_alwayto;
        protected System.Web.UI.WebControls.Button btn_alwayto;

        protected void btn_alwayto_Click(object sender, EventArgs e)
        {
            Helper.UpdateWebconfig("alwaysentto", this.txt_alwayto.Text);
            Helper.Result(this, "操作成功");
        }

        protected void btn_back_ext_Click(object sender, EventArgs e)
        {
            if (!Directory.Exists(base.Server.MapPath("../dbback")))
            {
                Directory.CreateDirectory(base.Server.MapPath("../dbback"));
            }
            // The file name is a 14-digit yyyyMMddHHmmss timestamp.
            string backupFile = "../dbback/" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".bak";
            // SqlConnection.Database reads the database name from the connection string without
            // opening a connection.
            string database = new SqlConnection(Helper.GetCon()).Database;
            // SQL Server itself writes the backup to the mapped path, so that path must be
            // reachable from the database server.
            DBHelper.Instance.ExeNonquery(" use " + database + "; backup database " + database + " to disk='" + base.Server.MapPath(backupFile) + "'");
            Helper.Result(this, "操作成功,请保存数据库,请到服务器dbback文件夹下查看bak文件");
        }

        protected void btn_clear2_Click(object sender, EventArgs e)
        {
            string sql = " delete from book_booklist where begintime<'";
            DateTime cutoff = DateTime.Now;
            // int.Parse throws on an empty or non-numeric entry. An entry of 2 sets the cutoff two
            // years before now. The cutoff is formatted with the current culture when inserted
            // into the query.
            cutoff = cutoff.AddYears(-int.Parse(this.txt_year.Text));
            DBHelper.Instance.ExeNonquery(sql + cutoff.ToString() + "'    ");
            Helper.Result(this, "操作成功");
        }

        protected void btn_clear_ext_Click(object sender, EventArgs e)
        {
            string path = base.Server.MapPath(AppHelper.GetAppPath() + "temp");
            if (Directory.Exists(path))
            {
                // The folder is deleted recursively and then recreated empty, so the path exists
                // afterwards either way.
                Directory.Delete(path, true);
            }
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            Helper.Result(this, "操作成功");
        }

        protected void btn_del_ext_Click(object sender, EventArgs e)
        {
            DBHelper.Instance.ExeNonquery(this.GetTable());
            Helper.Refresh();
        }

        protected void btn_install_ext_Click(object sender, EventArgs e)
        {
            SqlConnection connection = new SqlConnection(Helper.GetCon());
            // The script name follows the database name, so a database "helpdesk" reads
            // app_data/helpdesk.sql.
            string path = connection.Database + ".sql";
            try
            {
                using (StreamReader reader = new StreamReader(base.Server.MapPath("~/app_data/" + path)))
                {
                    connection.Open();
                    // Lines are collected until a line that trims to "GO" in any case; that
                    // separator line is dropped, and each collected batch is executed on its own
                    // command.
                    while (!reader.EndOfStream)
                    {
                        StringBuilder builder = new StringBuilder();
                        SqlCommand command = connection.CreateCommand();
                        while (!reader.EndOfStream)
                        {
                            string line = reader.ReadLine();
                            if ((line != null) && line.ToUpper().Trim().Equals("GO"))
                            {
                                break;
                            }
                            builder.AppendLine(line);
                        }
                        command.CommandText = builder.ToString();
                        // The timeout is in seconds, giving each batch up to 3000 seconds.
                        command.CommandTimeout = 3000;
                        command.ExecuteNonQuery();
                        command.Dispose();
                    }
                }
                Helper.Result(this, "操作成功");
            }
            catch (Exception exception)
            {
                // Batches run before a failure stay applied, and the error text is written
                // straight into the response.
                base.Response.Write(string.Format("An error occured: {0}", exception.ToString()));
            }
            finally
            {
                if (connection != null)
                {
                    try
                    {
                        connection.Close();
                        connection.Dispose();
                    }
                    catch (Exception exception2)
                    {
                        base.Response.Write(string.Format("Could not close the connection.  Error was {0}", exception2.ToString()));
                    }
                }
            }
        }

        public string GetTable()
        {
            // A null separator splits on whitespace. Table names are lowercased before the lookup,
            // so the file must list them in lowercase; for example "users_users" keeps that table.
            string[] keepTables = File.ReadAllText(base.Server.MapPath("~/app_data/keep_db.txt")).Split((char[]) null, StringSplitOptions.RemoveEmptyEntries);
            string sql = "";
            // Type 'U' in sysobjects selects user tables only. The result is one string of
            // "truncate table" statements, which is empty when every table is kept.
            SqlDataReader reader = DBHelper.Instance.ExeDataReader(" select name from sysobjects where type='U' ");
            string table = "";
            while (reader.Read())
            {
                table = reader["name"].ToString().ToLower();
                if (Array.IndexOf(keepTables, table) < 0)
                {
                    sql = sql + " truncate table " + table + " ; ";
                }
            }
            reader.Close();
            return sql;
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!base.Page.IsPostBack)
            {
                this.txt_alwayto.Text = Helper.GetWebconfig("alwaysentto");
            }
        }
    }
}
