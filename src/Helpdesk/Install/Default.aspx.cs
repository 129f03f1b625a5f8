/*
 * One-time installer. It checks the inputs, refuses to run while install/lock.txt exists, probes
 * write access and confirms the server accepts the credentials against master. It then runs
 * app_data/book.sql in GO-separated batches against the chosen database, writes the connection
 * string and application path into web.config, creates lock.txt and redirects to the site root.
 * Any failure before lock.txt is written leaves the installer runnable again. CreateDatabase and
 * DeleteDatabase are standalone helpers that take a server connection string and a database name.
 */
namespace Helpdesk.Install
{
    using System;
    using System.Data.SqlClient;
    using System.IO;
    using System.Text;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Xml;

    public class _Default : Page
    {
        protected HtmlForm form1;
        protected TextBox svr;
        protected TextBox db;
        protected TextBox uid;
        protected TextBox pwd;
        protected Button Button1;

        protected void Page_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Any exception while opening counts as failure; no query is sent.
        /// </summary>
        public static bool CheckDb(string conn)
        {
            try
            {
                SqlConnection connection = new SqlConnection(conn);
                connection.Open();
                connection.Close();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            string applicationPath = base.Request.ApplicationPath;
            // Ensures a trailing slash, so "/helpdesk" becomes "/helpdesk/", while "/" stays as it
            // is.
            if (!applicationPath.EndsWith("/"))
            {
                applicationPath = applicationPath + "/";
            }
            string path = "book.sql";
            // dbConn targets the chosen database and is what gets saved to web.config. conn
            // targets master, so the server and credentials can be checked separately from the
            // target database.
            string dbConn = " server=" + this.svr.Text + "; database=" + this.db.Text + "; uid=" + this.uid.Text + "; pwd=" + this.pwd.Text + ";";
            string conn = " server=" + this.svr.Text + "; database=master; uid=" + this.uid.Text + "; pwd=" + this.pwd.Text + ";";
            // Server, user and password must be non-empty; the database box is not checked here.
            if (((this.svr.Text == "") || (this.uid.Text == "")) || (this.pwd.Text == ""))
            {
                Helper.Result(this, "参数无法为空");
            }
            else if (File.Exists(base.Server.MapPath("lock.txt")))
            {
                Helper.Result(this, "请先删除install下的lock.txt文件");
            }
            else
            {
                try
                {
                    // Writing a throwaway file probes write permission on the install folder,
                    // which lock.txt and web.config writes also depend on. The file is left in
                    // place.
                    File.WriteAllText(base.Server.MapPath("test_right.txt"), "test");
                }
                catch (Exception)
                {
                    Helper.Result(this, "系统无权写入文件夹权限，请给予文件夹读写权限。");
                    return;
                }
                if (!CheckDb(conn))
                {
                    Helper.Result(this, "系统无法连接数据库");
                }
                else
                {
                    // Declared outside the try so the finally block can close it after a failure.
                    SqlConnection connection = null;
                    try
                    {
                        using (StreamReader reader = new StreamReader(base.Server.MapPath("~/app_data/" + path)))
                        {
                            base.Response.Write("Connecting to SQL Server database...<BR>");
                            connection = new SqlConnection(dbConn);
                            connection.Open();
                            // Same batching as DB_Tool: lines build up until one that trims to
                            // "GO", and each batch runs with a 3000-second timeout.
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
                                command.CommandTimeout = 3000;
                                command.ExecuteNonQuery();
                                command.Dispose();
                            }
                        }
                        base.Response.Write("T-SQL file executed successfully");
                    }
                    catch (Exception exception)
                    {
                        base.Response.Write(string.Format("An error occured: {0}", exception.ToString()));
                        // Returning here skips the web.config update and lock.txt, so the install
                        // can be retried; the finally block still runs first.
                        return;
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
                    if (!WriteWebConfig(base.Server.MapPath("~/web.config"), dbConn, applicationPath))
                    {
                        Helper.Result(this, "系统无法修改web.config文件，请检查该文件。");
                        return;
                    }
                    // lock.txt is written only after every earlier step succeeded; its presence
                    // blocks later runs.
                    File.WriteAllText(base.Server.MapPath("lock.txt"), "1");
                    base.Response.Redirect("../");
                }
            }
        }

        public static bool DeleteDatabase(string conn, string dbname)
        {
            string name = dbname ?? "";
            // Quotes are doubled for the string literal and "]" is doubled for the bracketed name,
            // so "a]b" becomes [a]]b]. A null name is treated as empty. SINGLE_USER WITH ROLLBACK
            // IMMEDIATE drops other sessions so the DROP is not blocked.
            string cmdText = string.Format("EXEC msdb.dbo.sp_delete_database_backuphistory @database_name = '{0}'; ALTER DATABASE [{1}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE [{1}]", name.Replace("'", "''"), name.Replace("]", "]]"));
            try
            {
                using (SqlConnection connection = new SqlConnection(conn))
                {
                    SqlCommand command = new SqlCommand(cmdText) { Connection = connection };
                    connection.Open();
                    command.ExecuteNonQuery();
                    connection.Close();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Updates the first connectionStrings "add" whose name is "connectionstring" and the first
        /// appSettings "add" whose key is "apppath", both compared case-insensitively. The method
        /// returns true if either was found, and saves the file even when neither was. A missing
        /// section, or an "add" element lacking the attribute being read, throws and yields false.
        /// </summary>
        public static bool WriteWebConfig(string FileName, string conn, string appname)
        {
            try
            {
                bool found = false;
                XmlDocument document = new XmlDocument();
                document.Load(FileName);
                foreach (XmlNode node in document["configuration"]["connectionStrings"].ChildNodes)
                {
                    if ((node.Name == "add") && (node.Attributes["name"].Value.ToLower() == "connectionstring"))
                    {
                        node.Attributes["connectionString"].Value = conn;
                        found = true;
                        break;
                    }
                }
                foreach (XmlNode node2 in document["configuration"]["appSettings"].ChildNodes)
                {
                    if ((node2.Name == "add") && (node2.Attributes["key"].Value.ToLower() == "apppath"))
                    {
                        node2.Attributes["value"].Value = appname;
                        found = true;
                        break;
                    }
                }
                document.Save(FileName);
                return found;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public static bool CreateDatabase(string conn, string dbname)
        {
            // "]" is doubled inside the brackets, and a null name becomes empty. Any exception,
            // such as the database already existing, returns false.
            string cmdText = string.Format("CREATE DATABASE [{0}] ", (dbname ?? "").Replace("]", "]]"));
            try
            {
                using (SqlConnection connection = new SqlConnection(conn))
                {
                    SqlCommand command = new SqlCommand(cmdText) { Connection = connection };
                    connection.Open();
                    command.ExecuteNonQuery();
                    connection.Close();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
