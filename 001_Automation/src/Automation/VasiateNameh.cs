using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The state of an incoming letter: in progress, archived, answered (table vazname: Code, Dscr).</summary>
    public static class VasiateNameh
    {
        public static DataTable GetDataTable(SqlConnection conn, int cmdTimeout = 15)
        {
            DataTable dt = new DataTable();
            using (SqlCommand command = new SqlCommand("select Code, Dscr from vazname order by Code", conn))
            {
                command.CommandTimeout = cmdTimeout;
                using (SqlDataReader reader = command.ExecuteReader()) { dt.Load(reader); }
            }
            return dt;
        }
    }
}
