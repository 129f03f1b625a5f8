using System;
using System.Data;
using System.IO;
using System.Web;
using MiniExcelLibs;

public class ExcelHelper
{
    /// <summary>
    /// Writes dt as an .xlsx sheet (column names in the first row) to the virtual path.
    /// </summary>
    public static void TableToExcel(DataTable dt, string path)
    {
        string file = HttpContext.Current.Server.MapPath(path);
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        MiniExcel.SaveAs(file, dt);
    }
}
