using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// The registration numbers of incoming letters (table shomSabtInput), as Output_ShomSabt keeps
    /// the outgoing ones: a number reserved ahead ("free") holds its date until a letter takes it.
    /// </summary>
    public static class Input_ShomSabt
    {
        /// <summary>The reserved numbers (ShomSabt in Persian digits) and their dates.</summary>
        public static DataTable GetDataTable_FreeNumbers(int cmdTimeout = 15)
        {
            DataTable dataTable = new DataTable();
            using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand command = new SqlCommand("SELECT Cast(ShomSabt as nvarchar(MAX)) as ShomSabt, SabtDate FROM shomSabtInput where ltrim(rtrim(SabtDate)) <> '' order by ShomSabt", connection))
            {
                connection.Open();
                command.CommandTimeout = cmdTimeout;
                using (SqlDataReader reader = command.ExecuteReader()) { dataTable.Load(reader); }
            }
            foreach (DataColumn column in dataTable.Columns) column.ReadOnly = false;
            foreach (DataRow row in dataTable.Rows) row["ShomSabt"] = GlUtils.Num2Farsi(row["ShomSabt"].ToString());
            return dataTable;
        }

        public static long GetMaxShomSabt()
        {
            return GlUtils.Cnv2Long(GlUtils.ExecuteScalar("SELECT isnull(MAX(ShomSabt),0) FROM shomSabtInput", UserSession.ConnStr));
        }

        /// <summary>Takes the next number; a date reserves it as a free number, an empty date uses it now.</summary>
        public static string InsertNewShomSabt(string SabtDate, SqlConnection conn, SqlTransaction trn)
        {
            long newCode = GlUtils.Cnv2Long(GlUtils.ExecuteScalar("SELECT isnull(MAX(ShomSabt),0) FROM shomSabtInput", conn, trn)) + 1;
            using (SqlCommand command = new SqlCommand("INSERT INTO shomSabtInput (ShomSabt, SabtDate) VALUES (@ShomSabt, @SabtDate)", conn, trn))
            {
                command.Parameters.AddWithValue("@ShomSabt", newCode);
                command.Parameters.AddWithValue("@SabtDate", SabtDate ?? string.Empty);
                command.ExecuteNonQuery();
            }
            return newCode.ToString();
        }

        /// <summary>A reserved number taken by a letter is no longer free.</summary>
        public static void UpdateFreeShomSabt(long ShomSabt, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("UPDATE shomSabtInput SET SabtDate = '' WHERE ShomSabt = @ShomSabt", conn, trn))
            {
                command.Parameters.AddWithValue("@ShomSabt", ShomSabt);
                command.ExecuteNonQuery();
            }
        }
    }
}
