/*
 * Static calendar helpers. They give a day-of-month label with the weekday, the week of the year,
 * the Monday and Sunday of the week containing a date (weeks run Monday to Sunday), and fill year
 * and month dropdown lists.
 */
using System;
using System.Web; 
using System.Web.UI.WebControls;
 
    public class CldHelper
    {
 

        public static string Week(DateTime dt)
        {
            string[] strArr = new string[] { "周日", "周一", "周二", "周三", "周四", "周五", "周六" };
            // DayOfWeek numbers Sunday as 0, which matches the array order; a Wednesday the 15th
            // gives "15日 " followed by strArr[3].
            return dt.Day.ToString()+"日 "+strArr[Convert.ToInt32(dt.DayOfWeek)];
        }
        public static int weekofyear(DateTime dtime)
        {
            System.Globalization.GregorianCalendar gcal = new System.Globalization.GregorianCalendar();
            // With the FirstDay rule, week 1 is the week containing 1 January and weeks begin on
            // Monday. If 1 January is a Sunday, 2 January is already in week 2.
            return gcal.GetWeekOfYear(dtime, System.Globalization.CalendarWeekRule.FirstDay, DayOfWeek.Monday);

        }

        #region 根据给出日期返回 对应周的周日和周一


        // 获取当前一周的 周一       
        public static DateTime getWeekFirstDayMon(DateTime datetime)
        {
            //星期一为第一天 
            int weeknow = Convert.ToInt32(datetime.DayOfWeek);
            // Sunday (0) counts as the seventh day, so it steps back 6 days to Monday, and
            // Wednesday (3) steps back 2. The time of day is kept.
            weeknow = (weeknow == 0 ? (7 - 1) : (weeknow - 1));
            int daydiff = (-1) * weeknow;



            return datetime.AddDays(daydiff);
        }
        // 获取当前一周的 周日
        public static DateTime getWeekLastDaySun(DateTime datetime)
        {
            //星期日为最后一天 
            int weeknow = Convert.ToInt32(datetime.DayOfWeek);
            // Sunday returns itself, and Monday moves forward 6 days.
            weeknow = (weeknow == 0 ? 7 : weeknow);
            int daydiff = (7 - weeknow);

            return datetime.AddDays(daydiff);

        }

        #endregion

         

        #region 绑定年,月
        public static void InitYear(DropDownList ddl_year)
        {
            int year = DateTime.Now.Year;
            // Adds eight years, from five years back to two years ahead, in ascending order.
            for (int i = year - 5; i <= year + 2; i++)
            {
                ListItem li = new ListItem(i.ToString(), i.ToString());
               
                ddl_year.Items.Add(li);
            }
        }
        public static void InitMonth(ListControl ddl_month)
        {
            int year = DateTime.Now.Year;
            for (int i = 1; i <= 12; i++)
            {
                ListItem li = new ListItem(i.ToString(), i.ToString());

                ddl_month.Items.Add(li);
            }


        }
        public static void InitMonth2(ListControl ddl_month)
        {
            for (int i = 1; i <= 12; i++)
            {
                ListItem li = new ListItem();
                // Labels are padded to two digits with a month suffix while values stay unpadded;
                // 3 gives the label "03 月" and the value "3".
                if (i <= 9)
                {
                    li = new ListItem("0" + i.ToString() + " 月", i.ToString());
                }
                else
                {
                    li = new ListItem(i.ToString() + " 月", i.ToString());
                }
                 
                ddl_month.Items.Add(li);
            }


        }
        #endregion

    }
