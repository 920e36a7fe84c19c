/*
 * Holds the sign-off rows of an outgoing letter, one per signer, keyed by Type_Code, Type_Date and
 * Type_Time with SerialNo as the order. The loading constructors fill OutParafCollection and
 * dtAllSigners from ParafTable. When no rows exist, they synthesise a single signed entry from the
 * letter's own EMZA signer fields, so callers always get at least one entry. Static methods count
 * matching rows to test whether a signer exists or has signed. Instance methods insert a row or
 * update the signer code, the registration number or the sign flag. Each command joins trn only
 * when trn is not null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    [Serializable]
    public class Output_ParafTable
    {
        //Instance properties:
        private string shom_Sabt;

        public string Shom_Sabt
        {
            get { return shom_Sabt; }
            set { shom_Sabt = value; }
        }
        /// <summary>
        /// Position of this signer in the sign-off order; GetData reads the column as a byte, and
        /// the synthesised entry uses 1.
        /// </summary>
        private byte serialNo;

        public byte SerialNo
        {
            get { return serialNo; }
            set { serialNo = value; }
        }    
        private int signerCode;

        public int SignerCode
        {
            get { return signerCode; }
            set { signerCode = value; }
        }
        /// <summary>
        /// GetData fills this from j_Karbar for each row, or from the letter's signer when no rows
        /// exist.
        /// </summary>
        private string signerName; //Not in DB

        public string SignerName
        {
            get { return signerName; }
            set { signerName = value; }
        }
        private string signDate;

        public string SignDate
        {
            get { return signDate; }
            set { signDate = value; }
        }
        private string signTime;

        public string SignTime
        {
            get { return signTime; }
            set { signTime = value; }
        }
        private bool sign;

        public bool Sign
        {
            get { return sign; }
            set { sign = value; }
        }
        private int type_Code;

        public int Type_Code
        {
            get { return type_Code; }
            set { type_Code = value; }
        }
        private string type_Date;

        public string Type_Date
        {
            get { return type_Date; }
            set { type_Date = value; }
        }
        private string type_Time;

        public string Type_Time
        {
            get { return type_Time; }
            set { type_Time = value; }
        }    
        //Instance involatile fields:
        List<Output_ParafTable> outParafCollection;

        /// <summary>
        /// Entries in query order; after either loading constructor it has at least one item.
        /// </summary>
        public List<Output_ParafTable> OutParafCollection
        {
            get { return outParafCollection; }
            set { outParafCollection = value; }
        }
	    private DataTable _dtAllSigners;

        /// <summary>
        /// Raw ParafTable rows from the last load; unlike OutParafCollection it stays empty when no
        /// rows exist.
        /// </summary>
        public DataTable dtAllSigners
        {
            get { return _dtAllSigners; }
            set { _dtAllSigners = value; }
        }
        //Constructors
        public Output_ParafTable()
        {                      
        }
        /// <summary>
        /// Builds an unsigned row for a new signer from the letter's key; SerialNo and SignerCode
        /// still have to be set before Insert.
        /// </summary>
        public Output_ParafTable(Output OutP)
        {
            shom_Sabt = OutP.SHOM_SABT;
            type_Code = OutP.TYPE_CODE;
            type_Date = OutP.TYPE_DATE;
            type_Time = OutP.TYPE_TIME;
            signDate = string.Empty;
            signTime = string.Empty;
            sign = false;
        }
        /// <summary>
        /// Loads the signers matching the letter's type key. A null date or time becomes an empty
        /// string so that no parameter is left without a value.
        /// </summary>
        public Output_ParafTable(int TypeCode, string TypeDate, string TypeTime, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
	        string qry = "select * from ParafTable where Type_Code=@Type_Code AND Type_Date=@Type_Date AND Type_Time=@Type_Time";
            GetData(qry, Outp, Conn, trn,
                    new SqlParameter("@Type_Code", TypeCode),
                    new SqlParameter("@Type_Date", TypeDate ?? string.Empty),
                    new SqlParameter("@Type_Time", TypeTime ?? string.Empty));
        }
        public Output_ParafTable(string ShomSabt, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
	        // The trim means leading and trailing spaces in stored numbers are ignored, while the
	        // parameter is matched as given; rows come back ordered by SerialNo.
	        string qry = "select * from ParafTable where ltrim(rtrim(SHOM_SABT))=@SHOM_SABT order by SerialNo";
	        GetData(qry, Outp, Conn, trn, new SqlParameter("@SHOM_SABT", ShomSabt ?? string.Empty));
        }
        /// <summary>
        /// Shared loader for both query constructors. It runs the query, then maps each row into a
        /// new Output_ParafTable and falls back to the letter's own signer when nothing matched.
        /// </summary>
        private void GetData(string commandText, Output Outp, SqlConnection Conn, SqlTransaction trn, params SqlParameter[] parameters)
        {
            DataTable tblParaf = new DataTable();
            using (SqlCommand comm = new SqlCommand(commandText, Conn))
            {
                // Without this the command would run outside trn, and SQL Server rejects a command
                // on a connection that has a pending local transaction.
                if (trn != null)
                    comm.Transaction = trn;
                comm.Parameters.AddRange(parameters);
                using (SqlDataReader reader = comm.ExecuteReader())
                {
                    tblParaf.Load(reader);
                }
            }
            dtAllSigners = tblParaf;

            OutParafCollection = new List<Output_ParafTable>();
            Output_ParafTable item;
            foreach (DataRow dr in tblParaf.Rows)
            {
                item = new Output_ParafTable();
                item.Shom_Sabt = dr[fld_ShomSabt].ToString();
                // These direct casts require the columns to be non-null and of exactly these
                // types; a DBNull throws InvalidCastException, whereas ToString on DBNull gives an
                // empty string.
                item.serialNo = (byte)dr[fld_SerialNo];
                item.SignerCode = (int)dr[fld_SignerCode];
                // Runs one extra lookup per row on the same connection and transaction, after the
                // reader above has been closed.
                item.SignerName = new j_Karbar(item.SignerCode, Conn, trn).Full_Name;
                item.SignDate = dr[fld_SignDate].ToString();
                item.SignTime = dr[fld_SignTime].ToString();
                item.Sign = (bool)dr[fld_Sign];
                item.type_Code = (int)dr[fld_Type_Code];
                item.Type_Date = dr[fld_Type_Date].ToString();
                item.Type_Time = dr[fld_Type_Time].ToString();
                OutParafCollection.Add(item);
            }

            // Fallback for a letter with no ParafTable rows. It lists the letter's signer
            // (EMZA_CODE) as serial 1 and already signed, so SignedAny returns true.
            if (OutParafCollection.Count == 0)
            {
                item = new Output_ParafTable();
                item.Shom_Sabt = Outp.SHOM_SABT;
                item.SerialNo = 1;
                item.SignerCode = Outp.EMZA_CODE;
                item.SignerName = Outp.JKarbar_Signer.Full_Name;
                item.SignDate = Outp.EMZA_DATE;
                item.SignTime = Outp.EMZA_TIME;
                item.Sign = true;
                item.Type_Code = Outp.TYPE_CODE;
                item.Type_Date = Outp.TYPE_DATE;
                item.Type_Time = Outp.TYPE_TIME;
                OutParafCollection.Add(item);
            }
        }
        /// <summary>
        /// Scans the whole list without stopping, so when a signer code appears twice the last
        /// match wins; returns null when none match.
        /// </summary>
        public Output_ParafTable GetMyParafObj(int SignerCode)
        {
            Output_ParafTable parafObj = null;
            foreach (Output_ParafTable outParafObj in OutParafCollection)
            {
                if (outParafObj.SignerCode == SignerCode)
                {
                    parafObj = outParafObj;
                }
            }
            return parafObj;
        }
        /// <summary>
        /// Returns true at the first signed entry; false for an empty list. It throws if no list
        /// was loaded, as after the default constructor.
        /// </summary>
        public bool SignedAny()
        {
            bool flag = false;
            foreach (Output_ParafTable outParafObj in OutParafCollection)
            {
                if (outParafObj.Sign)
                {
                    flag = true;
                    break;
                }
            }
            return flag;
        }
        //Static Functions
        public static bool ExistSigner(int SignerCode, int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn, SqlTransaction trn)
        {
            // Matches a signer on the letter's type key regardless of the sign flag; null date or
            // time are sent as empty strings.
            string qry = " select count(*) " +
                         " FROM ParafTable " +
                         " WHERE " +
                         " SignerCode=@SignerCode AND Type_Code= @Type_Code AND Type_Date= @Type_Date AND Type_Time = @Type_Time";
            object result;
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                comm.CommandTimeout = 15;
                if (trn != null)
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@SignerCode", SignerCode));
                comm.Parameters.Add(new SqlParameter("@Type_Code", TypeCode));
                comm.Parameters.Add(new SqlParameter("@Type_Date", TypeDate ?? string.Empty));
                comm.Parameters.Add(new SqlParameter("@Type_Time", TypeTime ?? string.Empty));
                result = comm.ExecuteScalar();
            }
            // Cnv2Int turns the scalar count into an int; any count above zero, including
            // duplicates, means true.
            if (GlUtils.Cnv2Int(result) > 0)
                return true;
            else
                return false;
        }
        /// <summary>
        /// Same count as ExistSigner but only over rows whose Sign column equals '1'.
        /// </summary>
        public static bool Signed(int SignerCode, int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn, SqlTransaction trn)
        {
            string qry = " select count(*) " +
                         " FROM ParafTable " +
                         " WHERE " +
                         " SignerCode=@SignerCode AND (Sign = '1') AND Type_Code= @Type_Code AND Type_Date= @Type_Date AND Type_Time = @Type_Time";
            object result;
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                comm.CommandTimeout = 15;
                if (trn != null)
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@SignerCode", SignerCode));
                comm.Parameters.Add(new SqlParameter("@Type_Code", TypeCode));
                comm.Parameters.Add(new SqlParameter("@Type_Date", TypeDate ?? string.Empty));
                comm.Parameters.Add(new SqlParameter("@Type_Time", TypeTime ?? string.Empty));
                result = comm.ExecuteScalar();
            }
            if (GlUtils.Cnv2Int(result) > 0)
                return true;
            else
                return false;
        }
        //Instance functions:
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            // Timeout defaults to 15 seconds; the log entry below is written only when the insert
            // does not throw.
            using (SqlCommand comm = new SqlCommand())
            {
                comm.CommandTimeout = cmdTimeout;
                if (trn != null)
                    comm.Transaction = trn;
                comm.Connection = _connection;
                comm.CommandText = "INSERT INTO ParafTable (SHOM_SABT, TYPE_CODE, TYPE_DATE, TYPE_TIME, SerialNo, SignerCode, SignDate, SignTime, Sign) " +
                                   "VALUES (@SHOM_SABT, @TYPE_CODE, @TYPE_DATE, @TYPE_TIME, @SerialNo,  @SignerCode, @SignDate, @SignTime, @Sign)";

                comm.Parameters.AddWithValue("@SHOM_SABT", Shom_Sabt);
                comm.Parameters.AddWithValue("@TYPE_CODE", Type_Code);
                comm.Parameters.AddWithValue("@TYPE_DATE", Type_Date);
                comm.Parameters.AddWithValue("@TYPE_TIME", Type_Time);
                comm.Parameters.AddWithValue("@SerialNo", SerialNo);
                comm.Parameters.AddWithValue("@SignerCode", SignerCode);
                comm.Parameters.AddWithValue("@SignDate", SignDate);
                comm.Parameters.AddWithValue("@SignTime", SignTime);
                comm.Parameters.AddWithValue("@Sign", Sign);
                comm.ExecuteNonQuery();
                GlUtils.RegLog(" Insert ", " Output_ParafTable.cs", string.Empty, Shom_Sabt, Type_Code.ToString(), Type_Date, Type_Time);
            }
        }
        /// <summary>
        /// Finds the rows by this object's current SignerCode and type key and gives them
        /// NewSignerCode; the object's own SignerCode is not changed, so it still holds the old
        /// code afterwards.
        /// </summary>
        public void Update(int NewSignerCode, SqlConnection Conn, SqlTransaction trn)
        {
            // NewSignerCode is an int, so its formatted text is only digits and an optional minus
            // sign.
            string qry = string.Format(" UPDATE  ParafTable SET " +
                                       " SignerCode= {0} " +
                                       " WHERE " +
                                       " SignerCode=@SignerCode AND Type_Code=@Type_Code AND Type_Date=@Type_Date AND Type_Time=@Type_Time",
                                       NewSignerCode.ToString());
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                if (trn != null)
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@SignerCode", SignerCode));
                comm.Parameters.Add(new SqlParameter("@Type_Code", Type_Code));
                comm.Parameters.Add(new SqlParameter("@Type_Date", Type_Date));
                comm.Parameters.Add(new SqlParameter("@Type_Time", Type_Time));
                comm.ExecuteNonQuery();
            }
        }
        /// <summary>
        /// Rewrites the registration number on every row of the letter identified by Outp's type
        /// key, whatever the signer.
        /// </summary>
        public void UpdateShomSabt(string ShomSabt, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
            string qry = " UPDATE  ParafTable SET " +
                                       " SHOM_SABT = @SHOM_SABT " +
                                       " WHERE " +
                                       " Type_Code=@Type_Code AND Type_Date=@Type_Date AND Type_Time=@Type_Time";
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                if (trn != null)
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@SHOM_SABT", ShomSabt));
                comm.Parameters.Add(new SqlParameter("@Type_Code", Outp.TYPE_CODE));
                comm.Parameters.Add(new SqlParameter("@Type_Date", Outp.TYPE_DATE));
                comm.Parameters.Add(new SqlParameter("@Type_Time", Outp.TYPE_TIME));
                comm.ExecuteNonQuery();
                GlUtils.RegLog(" UpdateShomSabt ", " Output_ParafTable.cs", string.Empty, ShomSabt, Outp.TYPE_CODE.ToString(), Outp.TYPE_DATE, Outp.TYPE_TIME);
            }
        }
        /// <summary>
        /// Opens its own connection and disposes it on exit; with a null transaction the update
        /// commits on its own.
        /// </summary>
        public void Update(int SignerCode, bool Sign, Output Outp, string ConnStr)
        {
            using (SqlConnection __Conn = new SqlConnection(ConnStr))
            {
                __Conn.Open();
                UpdateWithConnOpen(SignerCode, Sign, Outp, __Conn, null);
            }
        }
        /// <summary>
        /// For callers that already hold an open connection and possibly a transaction.
        /// </summary>
        public void Update(int SignerCode, bool Sign, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
            UpdateWithConnOpen(SignerCode, Sign, Outp, Conn, trn);
        }
        /// <summary>
        /// Sets the sign flag for one signer of the letter identified by Outp's type key, then logs
        /// it under Outp's registration number.
        /// </summary>
        void UpdateWithConnOpen(int SignerCode, bool Sign, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
            string qry = " UPDATE  ParafTable SET " +
                                       " Sign = @Sign " +
                                       " WHERE " +
                                       " SignerCode=@SignerCode AND Type_Code=@Type_Code AND Type_Date=@Type_Date AND Type_Time=@Type_Time";
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                if(trn != null) 
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@Sign", Sign));
                comm.Parameters.Add(new SqlParameter("@SignerCode", SignerCode));
                comm.Parameters.Add(new SqlParameter("@Type_Code", Outp.TYPE_CODE));
                comm.Parameters.Add(new SqlParameter("@Type_Date", Outp.TYPE_DATE));
                comm.Parameters.Add(new SqlParameter("@Type_Time", Outp.TYPE_TIME));
                comm.ExecuteNonQuery();
                GlUtils.RegLog(" UpdateWithConnOpen ", " Output_ParafTable.cs", string.Empty, Outp.SHOM_SABT, Outp.TYPE_CODE.ToString(), Outp.TYPE_DATE, Outp.TYPE_TIME);
            }
        }
        /// <summary>
        /// Runs the same single-signer update as UpdateWithConnOpen, limited by SignerCode, and
        /// logs it under its own name.
        /// </summary>
        void UpdateThisSignerAndRest(int SignerCode, bool Sign, Output Outp, SqlConnection Conn, SqlTransaction trn)
        {
            string qry = " UPDATE  ParafTable SET " +
                                       " Sign = @Sign " +
                                       " WHERE " +
                                       " SignerCode=@SignerCode AND Type_Code=@Type_Code AND Type_Date=@Type_Date AND Type_Time=@Type_Time";
            using (SqlCommand comm = new SqlCommand(qry, Conn))
            {
                if(trn != null) 
                    comm.Transaction = trn;
                comm.Parameters.Add(new SqlParameter("@Sign", Sign));
                comm.Parameters.Add(new SqlParameter("@SignerCode", SignerCode));
                comm.Parameters.Add(new SqlParameter("@Type_Code", Outp.TYPE_CODE));
                comm.Parameters.Add(new SqlParameter("@Type_Date", Outp.TYPE_DATE));
                comm.Parameters.Add(new SqlParameter("@Type_Time", Outp.TYPE_TIME));
                comm.ExecuteNonQuery();
                GlUtils.RegLog(" UpdateThisSignerAndRest ", " Output_ParafTable.cs", string.Empty, Outp.SHOM_SABT, Outp.TYPE_CODE.ToString(), Outp.TYPE_DATE, Outp.TYPE_TIME);
            }
        }
        //Constants
        public const string fld_ShomSabt = "Shom_Sabt";
        public const string fld_SerialNo = "SerialNo";
        public const string fld_SignerCode = "SignerCode";
        public const string fld_SignDate = "SignDate";
        public const string fld_SignTime = "SignTime";
        public const string fld_Sign = "Sign";
        public const string fld_Type_Code = "Type_Code";
        public const string fld_Type_Date = "Type_Date";
        public const string fld_Type_Time = "Type_Time";
    }
}
