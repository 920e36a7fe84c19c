/*
 * Reads, allocates and releases registration numbers for outgoing texts, held as Code and SabtDate
 * rows in shomSabtOutPut. InsertNewShomSabt takes the current maximum Code plus one inside the
 * caller's transaction and stores it with a date. UpdateFreeShomSabt blanks a row's date, and the
 * GetDataTable_FreeNumbers overloads list only rows whose date is not blank, in Code order. The
 * instance part is a plain serializable holder for one number and its date.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// شماره ثبت ارسالی 
    /// </summary>
    [Serializable]
    public class Output_ShomSabt
    {
        #region FIELD NAMES CONSTANTS

        /// <summary>
        /// Column-name constants for shomSabtOutPut, matching the names used in the SQL below.
        /// </summary>
        public const string fld_Code = "Code"; //کد شماره ثبت ارسالی
        public const string fld_SabtDate = "SabtDate"; //تاریخ ثبت متن خروجی

        #endregion

        #region FIELDS

        private float sabtShom;
        private string sabtDate;

        #endregion

        #region PROPERTIES

        public float SabtShom
        {
            get { return sabtShom; }
            set { sabtShom = value; }
        }

        public string SabtDate { get { return sabtDate; } set { sabtDate = value; } }

        #endregion
        #region Constructors

        public Output_ShomSabt()
        {
            // A new instance starts with an empty date rather than null.
            sabtDate = string.Empty;
        }

        #endregion
        #region CRUD METHODS

        /// <summary>
        /// The caller's connection must already be open, because no Open is called here, and the
        /// query runs outside any transaction.
        /// </summary>
        public static DataTable GetDataTable_FreeNumbers(SqlConnection _connection, int cmdTimeout = 15)
        {
            DataTable dataTable = new DataTable();
            string sqlText = "SELECT  Cast (Code as nvarchar(MAX)) as ShomSabt, SabtDate  " +
                             " FROM  shomSabtOutPut   where ltrim(rtrim(SabtDate))<> ''  order by Code ";
            using (SqlCommand selectCommand = new SqlCommand(sqlText, _connection))
            {
                selectCommand.CommandTimeout = cmdTimeout;
                using (SqlDataReader reader = selectCommand.ExecuteReader())
                {
                    dataTable.Load(reader);
                }
            }
            #region Make DataTable Editable
            // The cast ShomSabt column may load as read-only, and writing to a read-only column
            // throws, so this must run before the rewrite loop below.
            foreach (DataColumn column in dataTable.Columns)
            {
                column.ReadOnly = false;
            }
            #endregion
            #region Convert Numbers To Farsi Digits
            // ShomSabt is rewritten as text through GlUtils.Num2Farsi, so the returned table holds
            // strings for display, not numeric codes.
            foreach (DataRow row in dataTable.Rows)
            {
                row["ShomSabt"] = GlUtils.Num2Farsi(row["ShomSabt"].ToString());
            }
            #endregion
            return dataTable;
        }

        /// <summary>
        /// Same query as the overload above, but on its own connection from UserSession.ConnStr,
        /// opened and disposed within this call.
        /// </summary>
        public static DataTable GetDataTable_FreeNumbers(int cmdTimeout = 15)
        {
            DataTable dataTable = new DataTable();
            string sqlText = "SELECT  Cast (Code as nvarchar(MAX)) as ShomSabt, SabtDate  " +
                             " FROM  shomSabtOutPut   where ltrim(rtrim(SabtDate))<> ''  order by Code ";
            using (SqlConnection connection = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                using (SqlCommand selectCommand = new SqlCommand(sqlText, connection))
                {
                    connection.Open();
                    selectCommand.CommandTimeout = cmdTimeout;
                    using (SqlDataReader reader = selectCommand.ExecuteReader())
                    {
                        dataTable.Load(reader);
                    }
                }
            }
            #region Make DataTable Editable
            foreach (DataColumn column in dataTable.Columns)
            {
                column.ReadOnly = false;
            }
            #endregion
            #region Convert Numbers To Farsi Digits
            foreach (DataRow row in dataTable.Rows)
            {
                row["ShomSabt"] = GlUtils.Num2Farsi(row["ShomSabt"].ToString());
            }
            #endregion
            return dataTable;
        }

        /// <summary>
        /// Runs on a separate connection and returns 0 when the table is empty, because of isnull.
        /// </summary>
        public static long GetMaxShomSabt()
        {
            long result = 0;
            result = (long)GlUtils.ExecuteScalar("SELECT isnull (MAX(Code),0) FROM  shomSabtOutPut ", UserSession.ConnStr.ToString());
            return result;
        }

        /// <summary>
        /// Reads the maximum on the caller's connection and transaction, so a number inserted
        /// earlier in the same transaction is already counted.
        /// </summary>
        public static long GetMaxShomSabt(SqlConnection _connection, SqlTransaction trn)
        {
            long result = 0;
            string sqlText = "SELECT isnull (MAX(Code),0) FROM  shomSabtOutPut ";
            result = GlUtils.Cnv2Long(GlUtils.ExecuteScalar(sqlText, _connection, trn, 15));
            return result;
        }

        public static string InsertNewShomSabt(string SabtDate, SqlConnection _connection, SqlTransaction trn,
                                               bool TempShomSabt = false)
        {
            string result;
            // A temporary number is one below the smallest SHOM_SABT in Output, e.g. a minimum of
            // 1 gives 0 and a minimum of -3 gives -4; nothing is inserted, and the query uses
            // UserSession.ConnStr, not the passed transaction.
            if (TempShomSabt)
            {
                result = GlUtils.ExecuteScalar("SELECT MIN(CAST(SHOM_SABT AS int)) FROM  Output ", UserSession.ConnStr.ToString()).ToString();
                result = (GlUtils.Cnv2Int(result) - 1).ToString();
            }
            else
            {
                // Example: a maximum of 120 inserts Code 121 and returns "121", and an empty table
                // gives 1.
                long newCode = GetMaxShomSabt(_connection, trn) + 1;
                result = newCode.ToString();
                var sqlText = "INSERT INTO shomSabtOutPut (Code, SabtDate) VALUES (@Code, @SabtDate)";
                using (SqlCommand insertCommand = new SqlCommand(sqlText, _connection, trn))
                {
                    insertCommand.CommandTimeout = 15;
                    insertCommand.Parameters.AddWithValue("@Code", newCode);
                    // A null date is stored as an empty string.
                    insertCommand.Parameters.AddWithValue("@SabtDate", SabtDate ?? string.Empty);
                    insertCommand.ExecuteNonQuery();
                }
            }

            return result;
        }

        public static void UpdateFreeShomSabt(string ShomSabt, SqlConnection _connection, SqlTransaction trn)
        {
            // Only the date is cleared and the row is kept, so the code drops out of the
            // GetDataTable_FreeNumbers results; a code with no matching row changes nothing.
            string sqlText = "UPDATE  ShomSabtOutput  SET  SabtDate = ''  WHERE Code = @Code";
            using (SqlCommand updateCommand = new SqlCommand(sqlText, _connection, trn))
            {
                updateCommand.CommandTimeout = 15;
                updateCommand.Parameters.AddWithValue("@Code", ShomSabt.Trim());
                updateCommand.ExecuteNonQuery();
            }
        }

        #endregion
    }
}
