using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The state of an incoming letter: in progress, archived, answered (table vazname: Code, Dscr).</summary>
    public static class VasiateNameh
    {
        public static DataTable GetDataTable(SqlConnection conn, int cmdTimeout = 15)
        {
            return CSCode.DBManager.TableHandler.GetDataTable("select Code, Dscr from vazname order by Code", conn, null, cmdTimeout);
        }

        /// <summary>The state's name (its row of vazname), or empty for an unknown code.</summary>
        public static string GetVazName(byte code)
        {
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand command = new SqlCommand("select Dscr from vazname where Code = @Code", conn))
            {
                command.Parameters.AddWithValue("@Code", code);
                conn.Open();
                return System.Convert.ToString(command.ExecuteScalar());
            }
        }
    }
}
