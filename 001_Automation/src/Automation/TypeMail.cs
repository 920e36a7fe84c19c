/*
 * Maps rows of the TypeMail table (a byte Code with a text description Dscr) to objects and
 * provides the reads and writes around them. The instance constructors load one row by code
 * through GetData, which fills the properties from a single-row reader. The static GetDataTable
 * overloads return the whole table and differ only in who opens the connection and whether a
 * transaction is attached. Insert takes the next code from GetMaxCode, Update rewrites the
 * description of an existing code, and Delete removes a code on its own connection and reports
 * failure as text instead of throwing.
 */
using System;
using System.Data;
using System.Data.SqlClient;
namespace Automation
{
    [Serializable()]
    public class TypeMail
    {
        //--------------------------------
        // Table: TypeMail
        //--------------------------------
        public const string fld_Code = "Code";
        public const string fld_Dscr = "Dscr";
        public const string tbl_TypeMail = "TypeMail";

        //--------------------------------
        // Variables
        //--------------------------------
        private string dscr;
        private byte code;
        //--------------------------------
        // Methods & Properties
        //--------------------------------
        public string Dscr
        {
            get { return dscr; }
            // Every assigned description is trimmed, so stored values carry no outer spaces;
            // assigning null throws here.
            set { dscr = value.Trim(); }
        }


        public byte Code
        {
            get { return code; }
            set { code = value; }
        }
        //--------------------------------
        // Constructor
        //--------------------------------
        public TypeMail()
        {
            dscr = string.Empty;
        }

        /// <summary>
        /// Opens and disposes its own connection around the read. dCode is a byte, so it is
        /// formatted into the SQL text as plain digits.
        /// </summary>
        public TypeMail(string ConnectionString, byte dCode)
        {
            string cmdText = string.Format("select * from {0} where Code = {1}", TypeMail.tbl_TypeMail, dCode.ToString());
            using (SqlConnection _connection = new SqlConnection(ConnectionString))
            {
                _connection.Open();
                GetData(cmdText, _connection, null);
            }
        }

        /// <summary>
        /// Uses the caller's connection, which must already be open, and runs inside trn when one
        /// is given.
        /// </summary>
        public TypeMail(byte dCode, SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            string cmdText = string.Format("select * from {0} where Code = {1}", TypeMail.tbl_TypeMail, dCode.ToString());
            GetData(cmdText, _connection, trn, cmdTimeout);
        }
        private void GetData(string commandText, SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand _command = new SqlCommand(commandText, _connection))
            {
                _command.CommandTimeout = cmdTimeout;
                if (trn != null) _command.Transaction = trn;

                using (SqlDataReader _reader = _command.ExecuteReader(CommandBehavior.SingleRow))
                {
                    // When no row has this code, Read returns false and the field access below
                    // throws, so a missing code surfaces as an exception rather than an empty
                    // object. The byte cast expects Code to arrive as a tinyint value.
                    _reader.Read();
                    Code = (byte)_reader[TypeMail.fld_Code];
                    Dscr = _reader[TypeMail.fld_Dscr].ToString();
                }
            }
        }

    #region static class methods
        /// <summary>
        /// Opens, uses and disposes its own connection; the other two overloads expect an already
        /// open connection from the caller.
        /// </summary>
        public static DataTable GetDataTable(string ConnectionString)
        {
            DataTable tbl = new DataTable();
            string commandText = @"SELECT  * FROM  TypeMail ";
            using (SqlConnection _connection = new SqlConnection(ConnectionString))
            {
                _connection.Open();
                using (SqlCommand _command = new SqlCommand(commandText, _connection))
                {
                    using (SqlDataReader _dataReader = _command.ExecuteReader())
                    {
                        tbl.Load(_dataReader);
                    }
                }
            }
            return tbl;
        }

        public static DataTable GetDataTable(SqlConnection _connection, int cmdTimeout = 15)
        {
            DataTable tbl = new DataTable();
            string commandText = @"SELECT  * FROM  TypeMail ";

            using (SqlCommand _command = new SqlCommand(commandText, _connection))
            {
                _command.CommandTimeout = cmdTimeout;
                using (SqlDataReader _dataReader = _command.ExecuteReader())
                {
                    tbl.Load(_dataReader);
                }
            }
            return tbl;
        }

        public static DataTable GetDataTable(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            DataTable tbl = new DataTable();
            string commandText = @"SELECT  * FROM  TypeMail ";
            using (SqlCommand _command = new SqlCommand(commandText, _connection))
            {
                _command.CommandTimeout = cmdTimeout;
                _command.Transaction = trn;
                using (SqlDataReader _dataReader = _command.ExecuteReader())
                {
                    tbl.Load(_dataReader);
                }
            }
            return tbl;
        }
        public static bool DescAlreadyExist(string Desc)
        {
            // Both sides are trimmed and single quotes are doubled so the text stays one SQL
            // literal; for example, it's becomes 'it''s'. No connection or transaction is passed
            // to GlUtils.ExecuteScalar here.
            string cmdText = string.Format(@"SELECT COUNT(*) FROM  TypeMail  WHERE ltrim(rtrim(Dscr)) = '{0}'", Desc.Trim().Replace("'", "''"));
            int i = Convert.ToInt32(GlUtils.ExecuteScalar(cmdText));
            if (i > 0) return true;
            else return false;
        }

        public static byte GetMaxCode(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            byte i = 0;
            // isnull turns an empty table into 0, so the first code inserted is 1. The byte cast
            // requires the scalar to arrive boxed as a byte.
            i = (byte)GlUtils.ExecuteScalar(@"SELECT isnull (MAX(Code),0) FROM  [dbo].[TypeMail] ", _connection, trn, cmdTimeout);
            return i;
        }
        #endregion

        #region instance methods
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand _command = new SqlCommand())
            {
                _command.CommandTimeout = cmdTimeout;
                if (trn != null) _command.Transaction = trn;
                _command.Connection = _connection;
                _command.CommandText = @"INSERT INTO [dbo].[TypeMail] (Code,  Dscr) VALUES (@Code, @Desc)";
                // The instance's Code property is not used: the new code is the current maximum
                // plus one, so 4 becomes 5. The sum is an int cast back to byte, so in an
                // unchecked context a maximum of 255 gives 0. Code is not updated with the value
                // written.
                _command.Parameters.AddWithValue("@Code", (byte)(GetMaxCode(_connection, trn, cmdTimeout) + 1));
                _command.Parameters.AddWithValue("@Desc", Dscr);
                
                _command.ExecuteNonQuery();
            }
        }
        /// <summary>
        /// Changes only the Dscr of the row matching Code. When no row matches, nothing changes and
        /// no error is raised, because the affected-row count is discarded.
        /// </summary>
        public void Update(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand _command = new SqlCommand())
            {
                _command.CommandTimeout = cmdTimeout;
                if (trn != null) _command.Transaction = trn;
                _command.Connection = _connection;
                _command.CommandText = @"UPDATE  TypeMail SET Dscr = @Desc WHERE Code = @Code";
                _command.Parameters.AddWithValue("@Code", Code);
                _command.Parameters.AddWithValue("@Desc", Dscr);
                _command.ExecuteNonQuery();
            }
        }


        /// <summary>
        /// Opens its own connection, so it cannot join a caller's transaction. Returns an empty
        /// string on success and the exception message on failure; a code with no matching row also
        /// returns an empty string.
        /// </summary>
        public static string Delete(byte Code, string connStr)
        {
            string strRes = string.Empty;
            try
            {
                using (SqlConnection _connection = new SqlConnection(connStr))
                {
                    using (SqlCommand _command = new SqlCommand())
                    {
                        _command.CommandText = @"DELETE  TypeMail WHERE Code = @Code";
                        _command.Parameters.AddWithValue("@Code", Code);
                        _command.Connection = _connection;
                        _command.Connection.Open();
                        _command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                strRes = ex.Message;
            }
            return strRes;
        }
        #endregion
    }
}
