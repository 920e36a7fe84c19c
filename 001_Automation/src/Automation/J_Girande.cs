/*
 * Maps rows of the j_girande table, each linking a record to a Girande value, where the record is
 * identified either by shom_sabt or by type_code, type_date and type_time; it reads and inserts
 * these rows over ADO.NET. The GetDataTable_GirAsli overloads return rows with Roonevesht = 0 and
 * the GetDataTable_GirRoonevesht overloads rows with Roonevesht = 1. Most of them merge Girande
 * and Dakheli into one GirCode column. Overloads with the same filter differ only in where the
 * connection comes from: an open SqlConnection, a connection string, or the ASP.NET session's
 * ConnStr.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using System.Xml.Serialization;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;

namespace Automation
{
    /// <summary>
    /// Serializable record of one j_girande row; j_girandeID is carried on the object but Insert
    /// does not write it.
    /// </summary>
    [Serializable]
    public class j_Girande
    {
        private string shom_sabtField;

        private string type_timeField;

        private string type_dateField;

        private int type_codeField;

        private int girandeField;

        private string girandeAshkhasField;

        private bool rooneveshtField;

        private long j_girandeIDField;

        private bool dakheliField;


        public string shom_sabt
        {
            get { return this.shom_sabtField; }
            set { this.shom_sabtField = value; }
        }


        public string type_time
        {
            get { return this.type_timeField; }
            set { this.type_timeField = value; }
        }


        public string type_date
        {
            get { return this.type_dateField; }
            set { this.type_dateField = value; }
        }


        public int type_code
        {
            get { return this.type_codeField; }
            set { this.type_codeField = value; }
        }


        public int girande
        {
            get { return this.girandeField; }
            set { this.girandeField = value; }
        }

        public string GirandeAshkhas
        {
            get { return this.girandeAshkhasField; }
            set { this.girandeAshkhasField = value; }
        }

        public bool Roonevesht
        {
            get { return this.rooneveshtField; }
            set { this.rooneveshtField = value; }
        }

        public long j_girandeID
        {
            get { return j_girandeIDField; }
            set { j_girandeIDField = value; }
        }

        public bool Dakheli
        {
            get { return dakheliField; }
            set { dakheliField = value; }
        }


        public j_Girande()
        {

        }
        /// <summary>
        /// Copies only the Output's identifying fields; girande, GirandeAshkhas and the two flags
        /// keep their defaults until they are set.
        /// </summary>
        public j_Girande(Output OutP)
        {
            this.shom_sabtField = OutP.SHOM_SABT;
            this.type_codeField = OutP.TYPE_CODE;
            this.type_dateField = OutP.TYPE_DATE;
            this.type_timeField = OutP.TYPE_TIME;
        }
        public static System.Data.DataTable GetDataTable_GirAsli(string ShomSabt, SqlConnection conn)
        {

            // STR pads each number to its default width of 10 characters, so Girande 12 and
            // Dakheli 1 give '        12|         1', and readers must split on '|' and trim each
            // side. Quotes in ShomSabt are doubled before it is placed in the literal.
            string commandText = string.Format("SELECT GirandeAshkhas, (str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 0 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(conn, "j_Girande", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirAsli(string ShomSabt, string ConnStr)
        {

            string commandText = string.Format("SELECT GirandeAshkhas, (str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 0 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(ConnStr, "j_Girande", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirAsli(string ShomSabt)
        {

            string commandText = string.Format("SELECT GirandeAshkhas, (str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 0 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            // Needs HttpContext.Current with ConnStr in session; outside a request, the session
            // lookup fails with NullReferenceException.
            DataTable table = new TableHandler(HttpContext.Current.Session["ConnStr"].ToString(), "j_Girande", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirAsli(int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn)
        {

            // Filters by the type key instead of shom_sabt; TypeCode is inserted as an unquoted
            // number, while the date and time are trimmed, quote-doubled string literals.
            string commandText = string.Format("SELECT GirandeAshkhas,(str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 0 AND   type_code ={0}  AND type_date='{1}' AND  type_time='{2}' ", TypeCode.ToString(), TypeDate.Trim().Replace("'", "''"), TypeTime.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(Conn, "j_Girande", commandText).Table;
            return table;
        }

        /// <summary>
        /// Same query shape as GetDataTable_GirAsli but with Roonevesht = 1, and the result table
        /// is named j_GirandeRoo.
        /// </summary>
        public static System.Data.DataTable GetDataTable_GirRoonevesht(string ShomSabt, SqlConnection conn)
        {

            string commandText = string.Format("SELECT GirandeAshkhas, (str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 1 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(conn, "j_GirandeRoo", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirRoonevesht(string ShomSabt, string ConnStr)
        {

            string commandText = string.Format("SELECT GirandeAshkhas, (str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 1 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(ConnStr, "j_GirandeRoo", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirRoonevesht(string ShomSabt)
        {

            // Unlike its siblings, this overload returns Girande, Dakheli and Roonevesht as
            // separate columns under the table name j_Girande, so its callers read different
            // columns.
            string commandText = string.Format("SELECT GirandeAshkhas,Girande,Dakheli,Roonevesht FROM j_girande WHERE  Roonevesht = 1 AND  ltrim(rtrim(shom_sabt))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(HttpContext.Current.Session["ConnStr"].ToString(), "j_Girande", commandText).Table;
            return table;
        }
        public static System.Data.DataTable GetDataTable_GirRoonevesht(int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn)
        {

            string commandText = string.Format("SELECT GirandeAshkhas,(str(Girande) +  '|' + str(Dakheli)) as GirCode FROM j_girande WHERE  Roonevesht = 1 AND type_code ={0}  AND type_date='{1}' AND  type_time='{2}'", TypeCode.ToString(), TypeDate.Trim().Replace("'", "''"), TypeTime.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(Conn, "j_GirandeRoo", commandText).Table;
            return table;
        }

        /// <summary>
        /// Inserts this object as one row using parameterized values; cmdTimeout is in seconds and
        /// defaults to 15, and the command joins trn only when it is not null.
        /// </summary>
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand command = new SqlCommand())
            {
                command.CommandTimeout = cmdTimeout;
                if (trn != null)
                {
                    command.Transaction = trn;

                }

                command.Connection = _connection;
                command.CommandText = "INSERT INTO J_GIRANDE (SHOM_SABT, TYPE_TIME,TYPE_DATE,GIRANDE,GirandeAshkhas,TYPE_CODE,Dakheli,Roonevesht) VALUES (@SHOM_SABT, @TYPE_TIME, @TYPE_DATE, @GIRANDE, @GirandeAshkhas, @TYPE_CODE, @Dakheli, @Roonevesht)";
                command.Parameters.AddWithValue("@SHOM_SABT", this.shom_sabt);
                command.Parameters.AddWithValue("@TYPE_TIME", this.type_time);
                command.Parameters.AddWithValue("@TYPE_DATE", this.type_date);
                command.Parameters.AddWithValue("@GIRANDE", this.girande);
                // AddWithValue takes its type from the value, so a null GirandeAshkhas or other
                // null string leaves the parameter unsupplied and the insert fails.
                command.Parameters.AddWithValue("@GirandeAshkhas", this.GirandeAshkhas);
                command.Parameters.AddWithValue("@TYPE_CODE", type_code);
                command.Parameters.AddWithValue("@Dakheli", this.Dakheli);
                command.Parameters.AddWithValue("@Roonevesht", this.Roonevesht);
                command.ExecuteNonQuery();

            }

        }
    }
}
