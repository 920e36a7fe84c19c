using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>How a letter came or goes (table typeSend: Code, send).</summary>
    public static class TypeSend
    {
        public static DataTable GetDataTable(SqlConnection conn, int cmdTimeout = 15)
        {
            DataTable dt = new DataTable();
            using (SqlCommand command = new SqlCommand("select code as Code, send from typeSend order by code", conn))
            {
                command.CommandTimeout = cmdTimeout;
                using (SqlDataReader reader = command.ExecuteReader()) { dt.Load(reader); }
            }
            return dt;
        }
    }
}
