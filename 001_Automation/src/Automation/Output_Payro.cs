/*
 * Holds one row of the PAYRO1 table as plain fields and moves it between code and database. One
 * constructor copies SHOM_SABT, TYPE_CODE, TYPE_DATE and TYPE_TIME from an Output. The other two
 * run a SELECT and put every matching PAYRO1 row into dtAllPayro; they leave the scalar fields at
 * their defaults (null, 0, false). Insert writes the current field values as one new row, so the
 * caller must set shom_payro and date_payro before calling it.
 */
using System;
using System.Linq;
using System.Web;
using System.Data.SqlClient;
using Automation;
using Automation.CSCode.DBManager;

namespace Automation
{
    // مربوط به جدول پراو
    [Serializable]
    public class Output_Payro
    {

        /// <summary>
        /// Copies only the four values that tie a row to its Output; shom_payro, date_payro and
        /// change keep their defaults until set.
        /// </summary>
        public Output_Payro(Output OutP)
        {
            this.shom_sabtField = OutP.SHOM_SABT;
            this.type_codeField = OutP.TYPE_CODE;
            this.type_dateField = OutP.TYPE_DATE;
            this.type_timeField = OutP.TYPE_TIME;

        }
        /// <summary>
        /// Loads into dtAllPayro each PAYRO1 row whose SHOM_SABT equals ShomSabt once both sides
        /// are trimmed, so ' 12 ' matches '12'. ShomSabt must not be null, because Trim is called
        /// on it.
        /// </summary>
        public Output_Payro(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {

            // Each single quote is doubled so the value stays inside the quoted SQL literal; for
            // example a'b becomes a''b.
            string str = string.Format("SELECT SHOM_PAYR, DATE_PAYR, SHOM_SABT  FROM   PAYRO1  WHERE ltrim(rtrim(SHOM_SABT))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            // The transaction overload of TableHandler is used only when trn is given, so the read
            // takes part in the caller's open transaction.
            if (trn == null)
                dtAllPayro = new TableHandler(Conn, "PAYRO1", str).Table;
            else
                dtAllPayro = new TableHandler(Conn, "PAYRO1", str, trn).Table;

        }


        /// <summary>
        /// Loads SHOM_PAYR and DATE_PAYR for each PAYRO1 row with exactly this TYPE_CODE, TYPE_DATE
        /// and TYPE_TIME. SHOM_SABT is not selected here. A null date or time is searched as an
        /// empty string, and the numeric code is written without quotes.
        /// </summary>
        public Output_Payro(int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn, SqlTransaction trn)
        {

            string str = string.Format("select SHOM_PAYR, DATE_PAYR from PAYRO1 where Type_Code={0} AND Type_Date='{1}' AND Type_Time='{2}'", TypeCode.ToString(), (TypeDate ?? string.Empty).Replace("'", "''"), (TypeTime ?? string.Empty).Replace("'", "''"));
            if (trn == null)
                dtAllPayro = new TableHandler(Conn, "PAYRO1", str).Table;
            else
                dtAllPayro = new TableHandler(Conn, "PAYRO1", str, trn).Table;

        }


        ///////////////////////////////////////////////////
        /// <summary>
        /// Structrue for Payro1 with Outputs. 
        /// </summary>
        private string shom_sabtField;
        private string shom_payroField;
        private string date_payroField;
        private string type_timeField;
        private string type_dateField;
        private int type_codeField;
        private string text_shapeField;
        private bool changeField;
        /// <summary>
        /// Holds the rows loaded by the query constructors; it is null for objects built from an
        /// Output unless it is set later.
        /// </summary>
        private System.Data.DataTable dtAllPayroField;   //Payro Affairs.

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

        public string shom_payro
        {
            get
            {
                return this.shom_payroField;
            }
            set
            {
                this.shom_payroField = value;
            }
        }

        public string date_payro
        {
            get
            {
                return this.date_payroField;
            }
            set
            {
                this.date_payroField = value;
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

        // Dataset of Payro for Output. 
        // پراو های یک مکاتبه با این ویژگی لود می شوند.
        public System.Data.DataTable dtAllPayro
        {
            get { return this.dtAllPayroField; }
            set { this.dtAllPayroField = value; }
        }

        ///////////////////////////////////// INSERT //////////////////////////////////////////////
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {

            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.CommandTimeout = cmdTimeout;
                // SqlCommand must carry the transaction when its connection has one pending, so
                // trn is attached only when it is given; _connection must already be open.
                if (trn != null)
                    cmd.Transaction = trn;
                cmd.Connection = _connection;
                cmd.CommandText = "INSERT INTO PAYRO1 " +
                "(SHOM_SABT, TYPE_CODE, TYPE_DATE, TYPE_TIME, SHOM_PAYR, DATE_PAYR) " +
                "VALUES (@SHOM_SABT, @TYPE_CODE, @TYPE_DATE, @TYPE_TIME, @SHOM_PAYR, @DATE_PAYR)";

                // Values are passed as parameters, so no quote doubling is needed here, unlike in
                // the SELECT constructors.
                cmd.Parameters.AddWithValue("@SHOM_SABT", shom_sabt);
                cmd.Parameters.AddWithValue("@TYPE_CODE", type_code);
                cmd.Parameters.AddWithValue("@TYPE_DATE", type_date);
                cmd.Parameters.AddWithValue("@TYPE_TIME", type_time);
                cmd.Parameters.AddWithValue("@SHOM_PAYR", shom_payro);
                cmd.Parameters.AddWithValue("@DATE_PAYR", date_payro);

                cmd.ExecuteNonQuery();
            }

        }



    }
}
