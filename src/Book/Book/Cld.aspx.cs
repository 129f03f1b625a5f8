/*
 * Shows on a DayPilot calendar the bookings of the person named by the username query value. Bind
 * loads the bookings that start in the ten days after the date in TextBox1 and binds them to
 * dpl_day. The day-count list and the date handler change the calendar's length or start date and
 * then rebind.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Net.Mail;
using System.Web;
using System.Web.Services;
namespace Book.Book
{
    public partial class Cld : System.Web.UI.Page
    {
     
      

        protected void Page_Load(object sender, EventArgs e)
        {


            if (!Page.IsPostBack)
            {
                TextBox1.Value= DateTime.Now.ToString("yyyy-MM-dd");
                
                 Bind();
            }
           
        }
        public void Bind()
        {
            string name = Request.QueryString["username"];
            Label2.Text = HttpUtility.HtmlEncode(name);
         
            // An empty box means today; any other text goes through DateTime.Parse, which throws
            // on text it cannot read.
            DateTime start = string.IsNullOrEmpty(TextBox1.Value) ? DateTime.Today : DateTime.Parse(TextBox1.Value);
            // The LIKE finds the name between semicolons in ';'+mgr+attend. For example, mgr "a;"
            // and attend "b;" give ";a;b;", which matches ";b;". begintime must be strictly after
            // @start, and rows with process 2 or 4 are left out.
            string strinit = @"
select book_booklist.id, 
          
         book_booklist.begintime, 
         book_booklist.endtime, 
         book_booklist.intro+'['+book_booklist.contactdept +' '+ contactname+' '+book_booklist.contacttel+',ID'+Convert(nvarchar(20),book_booklist.id)+']' as title 
         from book_booklist  
          where begintime>@start and begintime<@end and
            process<>2 and process<>4  and   ';'+mgr+attend like '%;'+@name+';%'";
            DataTable table = new DataTable();
            System.Data.SqlClient.SqlDataAdapter mySqlDataAdapter = new System.Data.SqlClient.SqlDataAdapter(strinit, Helper.GetCon("connectionstring"));
            mySqlDataAdapter.SelectCommand.Parameters.AddWithValue("@start", start);
            // The window stays ten days long whatever dpl_day.Days is set to.
            mySqlDataAdapter.SelectCommand.Parameters.AddWithValue("@end", start.AddDays(10));
            mySqlDataAdapter.SelectCommand.Parameters.AddWithValue("@name", name ?? "");
            mySqlDataAdapter.Fill(table);


            dpl_day.DataSource = table;
            dpl_day.DataBind();

                


        }

        protected void ddl_selectdays_SelectedIndexChanged(object sender, EventArgs e)
        {
            int days=Convert.ToInt32(ddl_selectdays.SelectedValue);
            dpl_day.Days = days;
            Bind();
        }

        protected void ddl_selectdays_SelectedIndexChanged2(object sender, EventArgs e)
        {


            // Writing today back into the box keeps Bind's query and the calendar's start on the
            // same date.
            if (string.IsNullOrEmpty(TextBox1.Value))
            {
                dpl_day.StartDate = System.DateTime.Now;
                TextBox1.Value = DateTime.Now.ToString("yyyy-MM-dd");
            }
            else
            {
                dpl_day.StartDate = DateTime.Parse(TextBox1.Value);
            }
            Bind();
        }


    }
}
