/*
 * Lists one user's folders from TypeOfBaygani, sorted by description. It then puts a row with Code
 * 0 and an empty description at index 0, so that a list bound to the result offers a "no folder"
 * choice ahead of the real ones.
 */
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The user's personal archive folders (table TypeOfBaygani), a blank one first.</summary>
    public static class Input_PersArchive_Define
    {
        public static DataTable GetDataTable(int userCode, SqlConnection conn, SqlTransaction trn, int cmdTimeout = 15)
        {
            DataTable dt = new DataTable();
            using (SqlCommand command = new SqlCommand("select Code, Dscr from TypeOfBaygani where CodeUser = @CodeUser order by Dscr", conn, trn))
            {
                // The timeout is in seconds and defaults to 15.
                command.CommandTimeout = cmdTimeout;
                command.Parameters.AddWithValue("@CodeUser", userCode);
                using (SqlDataReader reader = command.ExecuteReader()) { dt.Load(reader); }
            }
            DataRow blank = dt.NewRow();
            blank["Code"] = 0;
            blank["Dscr"] = string.Empty;
            dt.Rows.InsertAt(blank, 0);
            return dt;
        }
    }
}
