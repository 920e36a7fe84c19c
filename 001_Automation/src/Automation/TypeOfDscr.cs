/*
 * Reads one user's referral-order texts from table TypeOfDscr, sorted by DSCR. One overload runs
 * inside the caller's open connection and transaction; the other opens its own connection from a
 * connection string.
 */
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>A user's standard referral-order texts (table TypeOfDscr).</summary>
    public static class TypeOfDscr
    {
        /// <summary>The user's texts (column DSCR), in alphabetical order, on the caller's connection.</summary>
        public static DataTable GetDataTable(int userCode, SqlConnection conn, SqlTransaction trn, int cmdTimeout = 15)
        {
            // The command joins the caller's connection and transaction, so conn must already be
            // open, and it stays open after this returns.
            using (SqlCommand command = new SqlCommand("select * from TypeOfDscr where User_Code = @User_Code order by DSCR", conn, trn))
            {
                command.CommandTimeout = cmdTimeout;
                command.Parameters.AddWithValue("@User_Code", userCode);
                DataTable dt = new DataTable();
                // The reader is closed before the table is returned, which frees the connection
                // for the caller's next command.
                using (SqlDataReader reader = command.ExecuteReader()) { dt.Load(reader); }
                return dt;
            }
        }

        /// <summary>The user's texts (column DSCR), in alphabetical order.</summary>
        public static DataTable GetDataTable(int userCode, string connStr, int cmdTimeout = 15)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            using (SqlDataAdapter da = new SqlDataAdapter("select * from TypeOfDscr where User_Code = @User_Code order by DSCR", conn))
            {
                da.SelectCommand.CommandTimeout = cmdTimeout;
                da.SelectCommand.Parameters.AddWithValue("@User_Code", userCode);
                DataTable dt = new DataTable();
                // Fill opens the closed connection itself and closes it again afterwards.
                da.Fill(dt);
                return dt;
            }
        }
    }
}
