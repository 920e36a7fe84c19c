/*
 * Reads and writes ATFI1 rows. Each row links either a SHOM_SABT value or a TYPE_CODE, TYPE_DATE
 * and TYPE_TIME triple to SHOM_ATFI and DATE_ATFI values. The Output constructor copies the key
 * fields so the caller can set shom_atfi and date_atfi and then call Insert. The two query
 * constructors run a SELECT and put only the SHOM_ATFI and DATE_ATFI columns of the matching rows
 * into dtAllAtfi. The queries embed their text values in the SQL with single quotes doubled, while
 * Insert uses named parameters.
 */
using System;
using System.Data;

using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;

namespace Automation
{
    [Serializable()]
    public class Output_Atfi
    {

        private string shom_sabtField;

        private string shom_atfiField;

        private string date_atfiField;

        private string type_timeField;

        private string type_dateField;

        private int type_codeField;

        private string text_shapeField;

        /// <summary>
        /// Exposed as change. Insert does not write it.
        /// </summary>
        private bool changeField;

        #region Propertys


        public string shom_sabt
        {
            get
            {
                return this.shom_sabtField;
            }
            set
            {
                this.shom_sabtField = value;
            }
        }

        public string shom_atfi
        {
            get
            {
                // The getter trims, so it throws NullReferenceException when shom_atfi was never
                // set. Insert reads it through this getter, so shom_atfi must be set before
                // Insert.
                return this.shom_atfiField.Trim();
            }
            set
            {
                this.shom_atfiField = value;
            }
        }

        public string date_atfi
        {
            get
            {
                return this.date_atfiField;
            }
            set
            {
                this.date_atfiField = value;
            }
        }

        public string type_time
        {
            get
            {
                return this.type_timeField;
            }
            set
            {
                this.type_timeField = value;
            }
        }

        public string type_date
        {
            get
            {
                return this.type_dateField;
            }
            set
            {
                this.type_dateField = value;
            }
        }

        public int type_code
        {
            get
            {
                return this.type_codeField;
            }
            set
            {
                this.type_codeField = value;
            }
        }

        public bool change
        {
            get
            {
                return this.changeField;
            }
            set
            {
                this.changeField = value;
            }
        }

        /// <summary>
        /// Filled only by the two query constructors. It stays null after the Output constructor.
        /// </summary>
        DataTable dtAtfiField;
        public DataTable dtAllAtfi
        {
            get { return dtAtfiField; }
            set { dtAtfiField = value; }
        }

        #endregion Propertys


        //  Constructors
        public Output_Atfi(Output OutP)
        {
            // Copies only the key fields. shom_atfi, date_atfi and change are left unset.
            this.shom_sabtField = OutP.SHOM_SABT;
            this.type_codeField = OutP.TYPE_CODE;
            this.type_dateField = OutP.TYPE_DATE;
            this.type_timeField = OutP.TYPE_TIME;
        }
        public Output_Atfi(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            // Both sides are trimmed, so ' 123 ' matches a stored '123  '. ShomSabt must not be
            // null, because Trim is called on it. Doubling quotes keeps a value such as a'b a
            // single literal.
            string SQLCmd = string.Format("SELECT SHOM_ATFI, DATE_ATFI  FROM ATFI1 WHERE ltrim(rtrim(SHOM_SABT))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            // The query is the same either way. The transaction overload is needed when the
            // connection has a pending local transaction, because SqlClient requires commands on
            // it to carry that transaction.
            if (trn == null)
                dtAllAtfi = new Automation.CSCode.DBManager.TableHandler(Conn, "ATFI1", SQLCmd).Table;
            else
                dtAllAtfi = new Automation.CSCode.DBManager.TableHandler(Conn, "ATFI1", SQLCmd, trn).Table;
        }

        public Output_Atfi(int TypeCode, string TypeDate, string TypeTime,SqlConnection Conn, SqlTransaction trn )
        {
            // Unlike the SHOM_SABT lookup, Type_Date and Type_Time are compared without trimming.
            // A null date or time becomes an empty string, so it matches rows holding '' but not
            // rows holding NULL.
            string SQLCmd = string.Format("select SHOM_ATFI, DATE_ATFI from ATFI1 where Type_Code={0} AND Type_Date='{1}' AND Type_Time='{2}'", TypeCode.ToString(), (TypeDate ?? string.Empty).Replace("'", "''"), (TypeTime ?? string.Empty).Replace("'", "''"));
            if (trn == null)
                dtAllAtfi = new Automation.CSCode.DBManager.TableHandler(Conn, "ATFI1", SQLCmd).Table;
            else
                dtAllAtfi = new Automation.CSCode.DBManager.TableHandler(Conn, "ATFI1", SQLCmd, trn).Table;
        }

        /// <summary>
        /// _connection must be open, and trn is attached only when it is not null. AddWithValue
        /// infers types from the values: type_code goes as int and the strings as NVarChar. A null
        /// string gives a parameter that SqlClient reports as not supplied.
        /// </summary>
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.CommandTimeout = cmdTimeout;
                if (trn != null)
                    cmd.Transaction = trn;
                cmd.Connection = _connection;
                cmd.CommandText = @"INSERT INTO ATFI1 (SHOM_SABT, TYPE_CODE, TYPE_DATE, TYPE_TIME, shom_atfi, date_atfi) VALUES (@SHOM_SABT, @TYPE_CODE, @TYPE_DATE, @TYPE_TIME, @shom_atfi, @date_atfi)";
                cmd.Parameters.AddWithValue("@SHOM_SABT", shom_sabt);
                cmd.Parameters.AddWithValue("@TYPE_CODE", type_code);
                cmd.Parameters.AddWithValue("@TYPE_DATE", type_date);
                cmd.Parameters.AddWithValue("@TYPE_TIME", type_time);
                // Read through the trimming getter, so the stored shom_atfi has no leading or
                // trailing spaces, while date_atfi is stored as given.
                cmd.Parameters.AddWithValue("@shom_atfi", this.shom_atfi);
                cmd.Parameters.AddWithValue("@date_atfi", this.date_atfi);
                // Execute the command
                cmd.ExecuteNonQuery();
            }
        }
    }
}
