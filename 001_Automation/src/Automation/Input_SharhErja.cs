/*
 * Represents one row of the SharhErjaInput table and moves it to and from SQL Server. An instance
 * is filled either with session defaults or from an Input object. Insert writes it with all
 * fourteen columns. Update changes only dPeyGiri and TYPE on the rows matched by SHOM_SABT,
 * Girande and SerialNo. GetDataTable is the read side: it loads every row for one SHOM_SABT in
 * date and time order and adds the display names of both users. Database access uses
 * UserSession.ConnStr unless the caller passes its own connection and transaction.
 */
using System;
using System.Data;
using Automation.CSCode.DBManager;
using System.Data.SqlClient;
using Automation;
using Pririnex.Utility.DateTimeSuit;


namespace Automation
{
    [Serializable()]
    public class Input_SharhErja
    {
        #region FIELD ------------------------
        /// <summary>
        /// Together with Girande and SerialNo, this value selects the rows that Update changes.
        /// </summary>
        string shom_sabt = null;
        public string SHOM_SABT
        {
            get => shom_sabt;
            set => shom_sabt = value;
        }

        int user_code = 0;
        public int USER_CODE
        {
            get => user_code;
            set => user_code = value;
        }

        int user_code2 = 0;
        public int USER_CODE2
        {
            get => user_code2;
            set => user_code2 = value;
        }

        byte type = 0;
        public byte TYPE
        {
            get => type;
            set => type = value;
        }

        string _dDate = null;
        public string dDate
        {
            get => _dDate;
            set => _dDate = value;
        }

        string tTime = null;
        public string TTIME
        {
            get => tTime;
            set => tTime = value;
        }

        string toDate = null;
        public string ToDate
        {
            get => toDate;
            set => toDate = value;
        }

        string toTime = null;
        public string ToTime
        {
            get => toTime;
            set => toTime = value;
        }

        string dscr = null;
        public string DSCR
        {
            get => dscr;
            set => dscr = value;
        }

        string _dPeyGiri = null;
        public string dPeyGiri
        {
            get => _dPeyGiri;
            set => _dPeyGiri = value;
        }

        int aZUser_Code = 0;
        public int AzUser_Code
        {
            get => aZUser_Code;
            set => aZUser_Code = value;
        }

        bool dakheli = false;
        public bool Dakheli
        {
            get => dakheli;
            set => dakheli = value;
        }

        int girande = 0;
        public int Girande
        {
            get => girande;
            set => girande = value;
        }

        /// <summary>
        /// The parameterless constructor sets this to 1. Update matches on it, so it must equal the
        /// stored value for the row to change.
        /// </summary>
        int serialNo = 0;
        public int SerialNo
        {
            get => serialNo;
            set => serialNo = value;
        }

        #endregion
        //--------------------------------------------
        public Input_SharhErja()
        {
            // Defaults come from the session: the logged-in user's code, the current date from
            // UserSession and the current time. SHOM_SABT and DSCR stay null and should be set
            // before Insert, because a SqlParameter holding C# null rather than DBNull.Value is
            // not sent and the INSERT then fails.
            user_code = GlUtils.Cnv2Int(UserInfo.Code);
            user_code2 = 0;
            dDate = UserSession.FCurrentDate.ToString();
            tTime = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetTime();
            // ToDate and ToTime hold the text "0" rather than null, so their parameters are always
            // sent on Insert.
            ToDate = "0";
            ToTime = "0";
            // dPeyGiri starts as an empty string for the same reason.
            this.dPeyGiri = string.Empty;
            aZUser_Code = 0;
            dakheli = false;
            serialNo = 1;
        }
        //--------------------------------------------
        public Input_SharhErja(Input Inp)
        {
            // Copies the fields from Inp. USER_CODE2 and Girande both take Inp.GIRANDE, so the two
            // always hold the same code.
            this.user_code = Inp.USER_CODE;
            this.user_code2 = Inp.GIRANDE;
            this.dDate = UserSession.FCurrentDate;
            this.tTime = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetTime();
            this.ToDate = "0";
            this.ToTime = "0";
            this.dPeyGiri = string.Empty;
            aZUser_Code = 0;
            // Inp.Dakheli goes through Cnv2Int and then Convert.ToBoolean, so 0 gives false and
            // any other integer gives true.
            this.dakheli = Convert.ToBoolean(GlUtils.Cnv2Int(Inp.Dakheli));
            // TYPE comes from Inp.VAZ_NAMEH. DSCR is not copied and stays null.
            this.type = Inp.VAZ_NAMEH;
            this.shom_sabt = Inp.SHOM_SABT;
            this.girande = Inp.GIRANDE;
            this.serialNo = Inp.SerialNo;
        }
        /// <summary>
        /// Returns every SharhErjaInput row whose trimmed SHOM_SABT equals the trimmed argument,
        /// ordered by dDate then tTime, with two extra text columns for the users' full names. A
        /// null ShomSabt throws on Trim before any connection is opened.
        /// </summary>
        public static System.Data.DataTable GetDataTable(string ShomSabt, int cmdTimeout = 15)
        {
            DataTable t = new DataTable();
            // Single quotes in the argument are doubled so the value stays inside the SQL literal;
            // for example, 12'4 becomes '12''4'. Both sides are trimmed, so padding in stored
            // values does not stop a match. The two '' columns give the loop below places to write
            // the names.
            string cmd = string.Format("SELECT  *, '' as AzKarbarName, '' as BeKarbarName   FROM  SharhErjaInput  WHERE ltrim(rtrim(SHOM_SABT)) = '{0}' ORDER BY dDate, tTime ", ShomSabt.Trim().Replace("'", "''"));
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            {
                conn.Open();

                TableHandler th = new TableHandler(conn, "SharhErjaInput", cmd);
                t = th.Table;
                // Name lookups reuse the open connection, with one j_Karbar built per user code in
                // each row.
                foreach (DataRow R in t.Rows)
                {
                    // Any failure here is swallowed, such as a null User_Code failing the int
                    // cast. The row then keeps empty names, or only AzKarbarName if just the
                    // second lookup fails.
                    try
                    {
                        R["AzKarbarName"] = (new j_Karbar((int)R["User_Code"], conn)).Full_Name;
                        R["BeKarbarName"] = (new j_Karbar((int)R["User_Code2"], conn)).Full_Name;
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            return t;
        }
        //--------------------------------------------
        public void Insert()
        {
            // Opens a connection of its own and passes a null transaction, so the row is written
            // on its own. The using block closes the connection on return, even when the insert
            // throws.
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            {
                conn.Open();

                this.Insert(conn, null);
            }
        }
        //--------------------------------------------
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            // All fourteen columns are sent as parameters. conn must already be open, and trn,
            // when not null, must belong to conn.
            string cmd = "INSERT INTO SharhErjaInput (SHOM_SABT, USER_CODE, USER_CODE2, TYPE, dDate, TTIME, ToDate, ToTime, DSCR, dPeyGiri, AzUser_Code, Dakheli, Girande, SerialNo) VALUES (@SHOM_SABT, @USER_CODE, @USER_CODE2,@TYPE, @dDate, @TTIME, @ToDate, @ToTime, @DSCR, @dPeyGiri, @AzUser_Code, @Dakheli, @Girande, @SerialNo)";

            using (SqlCommand sqlCmd = new SqlCommand(cmd, conn, trn))
            {
                sqlCmd.Parameters.Add(new SqlParameter("@SHOM_SABT", SHOM_SABT));
                sqlCmd.Parameters.Add(new SqlParameter("@USER_CODE", USER_CODE));
                sqlCmd.Parameters.Add(new SqlParameter("@USER_CODE2", USER_CODE2));
                sqlCmd.Parameters.Add(new SqlParameter("@TYPE", TYPE));
                sqlCmd.Parameters.Add(new SqlParameter("@dDate", dDate));
                sqlCmd.Parameters.Add(new SqlParameter("@TTIME", TTIME));
                sqlCmd.Parameters.Add(new SqlParameter("@ToDate", ToDate));
                sqlCmd.Parameters.Add(new SqlParameter("@ToTime", ToTime));
                sqlCmd.Parameters.Add(new SqlParameter("@DSCR", DSCR));
                sqlCmd.Parameters.Add(new SqlParameter("@dPeyGiri", dPeyGiri));
                sqlCmd.Parameters.Add(new SqlParameter("@AzUser_Code", AzUser_Code));
                sqlCmd.Parameters.Add(new SqlParameter("@Dakheli", Dakheli));
                sqlCmd.Parameters.Add(new SqlParameter("@Girande", Girande));
                sqlCmd.Parameters.Add(new SqlParameter("@SerialNo", SerialNo));

                sqlCmd.ExecuteNonQuery();

                // The log entry is written only after ExecuteNonQuery succeeds; a failed insert
                // throws before this line.
                GlUtils.RegLog(" Insert ", " Input_SharhErja.cs", this.SHOM_SABT);
            }
        }
        //--------------------------------------------
        public void Update(SqlConnection conn, SqlTransaction trn)
        {
            // Only dPeyGiri and TYPE change, and every row matching SHOM_SABT, Girande and
            // SerialNo is updated. Zero matches raises no error, because the affected-row count is
            // ignored.
            string cmd = "UPDATE  SharhErjaInput SET dPeyGiri= @dPeyGiri, TYPE=@TYPE  WHERE  SHOM_SABT=@SHOM_SABT  AND  Girande=@Girande  AND  SerialNo=@SerialNo";

            using (SqlCommand sqlCmd = new SqlCommand(cmd, conn, trn))
            {
                sqlCmd.Parameters.Add(new SqlParameter("@TYPE", TYPE));
                sqlCmd.Parameters.Add(new SqlParameter("@dPeyGiri", dPeyGiri));
                sqlCmd.Parameters.Add(new SqlParameter("@SHOM_SABT", SHOM_SABT));
                sqlCmd.Parameters.Add(new SqlParameter("@Girande", Girande));
                sqlCmd.Parameters.Add(new SqlParameter("@SerialNo", SerialNo));

                sqlCmd.ExecuteNonQuery();

                // Unlike Insert, this log call passes no SHOM_SABT.
                GlUtils.RegLog(" Update ", " Input_SharhErja.cs");
            }
        }
    }
}
