/*
 * Stores a reply link between an incoming letter's registration number (shom_Sabt) and the
 * outgoing letter it answers (shom_Atfi). Insert writes one ATFI row, marks the outgoing letter as
 * answered, then loads that outgoing letter and adds a "reply" note to it that cites the incoming
 * number and date. When the reply's year is earlier than the session's current year, the outgoing
 * letter and note are reached through another year's database by connection string. Everything
 * else stays on the caller's conn and trn.
 */
using System;
using System.Web;
using System.Data.SqlClient;
using Pririnex.Utility.DateTimeSuit;


namespace Automation
{
    [Serializable]
    public class Input_Atfi
    {
        //Instance properties:
        private string shom_Sabt;

        /// <summary>
        /// Registration number of the incoming letter; copied from Input by the second constructor
        /// and cited in the reply note.
        /// </summary>
        public string Shom_Sabt
        {
            get { return shom_Sabt; }
            set { shom_Sabt = value; }
        }
        /// <summary>
        /// Number of the outgoing letter being answered; it keys the ATFI row, the SetResponsed
        /// call and the Output lookup in Insert.
        /// </summary>
        private string shom_Atfi;

        public string Shom_Atfi
        {
            get { return shom_Atfi; }
            set { shom_Atfi = value; }
        }
        /// <summary>
        /// Reply date as a string; Insert takes its year to choose which database holds the
        /// outgoing letter.
        /// </summary>
        private string date_Atfi;

        public string Date_Atfi
        {
            get { return date_Atfi; }
            set { date_Atfi = value; }
        }
        private bool change;

        public bool Change
        {
            get { return change; }
            set { change = value; }
        }
        private string text_Shape;

        public string Text_Shape
        {
            get { return text_Shape; }
            set { text_Shape = value; }
        }
        /// <summary>
        /// Only the Input constructor sets this; after the default constructor it is null, and
        /// string concatenation then leaves a blank where the date goes in the note.
        /// </summary>
        private string sabtDate;
        //constructors:
        public Input_Atfi()
        {
            change = false;
            text_Shape = "1";
        }
        /// <summary>
        /// Both constructors start with change false and text_Shape "1"; these are the values
        /// Insert writes unless they are changed before the call.
        /// </summary>
        public Input_Atfi(Input Inp)
        {
            shom_Sabt = Inp.SHOM_SABT;
            sabtDate = Inp.SABT_DATE;
            change = false;
            text_Shape = "1";
        }
        //Instance functions:
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            string qry = "INSERT INTO ATFI (SHOM_SABT, SHOM_ATFI, DATE_ATFI, CHANGE, TEXT_SHAPE) " +
                         "VALUES (@SHOM_SABT, @SHOM_ATFI, @DATE_ATFI, @CHANGE, @TEXT_SHAPE)";
            using (SqlCommand comm = new SqlCommand(qry, conn, trn))
            {
                comm.Parameters.Add(new SqlParameter("@SHOM_SABT", shom_Sabt));
                comm.Parameters.Add(new SqlParameter("@SHOM_ATFI", shom_Atfi));
                comm.Parameters.Add(new SqlParameter("@DATE_ATFI", date_Atfi));
                comm.Parameters.Add(new SqlParameter("@CHANGE", change));
                comm.Parameters.Add(new SqlParameter("@TEXT_SHAPE", text_Shape));
                comm.ExecuteNonQuery();
            }
            // Runs on the caller's connection and transaction even when the outgoing letter lives
            // in an earlier year's database.
            Output.SetResponsed(shom_Atfi, conn, trn);
            Output outObj;
            // Example: date_Atfi in year 1401 while CurrentYear is 1402 gives 1401 < 1402, so the
            // cross-year branch runs; equal or later years use the current connection.
            int Atfi_Year = GlUtils.Cnv2Int(DateTimeUtil.GetYear(date_Atfi));
            if (Atfi_Year < GlUtils.Cnv2Int(UserSession.CurrentYear)) // if automation is inter year
            {
                // Derives the database name for Atfi_Year from the current one, so the Output and
                // note below are read and written there instead of the current database.
                string __databaseName = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, Atfi_Year.ToString());
                string __connString = GlUtils.GetConnStr(__databaseName);
                outObj = new Output(shom_Atfi, __connString, false);
                Output_SharhErja sharhErjaObj = new Output_SharhErja();
                sharhErjaObj.type_code = outObj.TYPE_CODE;
                sharhErjaObj.type_date = outObj.TYPE_DATE;
                sharhErjaObj.type_time = outObj.TYPE_TIME;
                // The note text says that an incoming letter with this number and date was
                // registered in reply to this letter.
                sharhErjaObj.sharherja = "(*)" + Environment.NewLine + "  در جواب اين نامه ، نامه وارده اي با شماره " + shom_Sabt + " وتاريخ " + sabtDate + "ثبت گرديد " + Environment.NewLine;
                sharhErjaObj.noErja = "پاسخ";
                sharhErjaObj.timeErja = DateTimeUtil.GetTime();
                sharhErjaObj.dateErja = UserSession.FCurrentDate;
                sharhErjaObj.user_code1 = GlUtils.Cnv2Int(UserInfo.Code);
                sharhErjaObj.user_code2 = sharhErjaObj.user_code1;
                // Only the connection string is passed, not conn or trn, so this note is written
                // apart from the caller's transaction.
                sharhErjaObj.Insert(outObj, __connString);
            }
            else
            {
                // Same-year branch: loads the outgoing letter and writes the note inside the
                // caller's transaction.
                outObj = new Output(shom_Atfi, conn, trn, false);
                Output_SharhErja sharhErjaObj = new Output_SharhErja();
                sharhErjaObj.type_code = outObj.TYPE_CODE;
                sharhErjaObj.type_date = outObj.TYPE_DATE;
                sharhErjaObj.type_time = outObj.TYPE_TIME;
                sharhErjaObj.sharherja = "(*)" + Environment.NewLine + "  در جواب اين نامه ، نامه وارده اي با شماره " + shom_Sabt + " وتاريخ " + sabtDate + "ثبت گرديد " + Environment.NewLine;
                sharhErjaObj.noErja = "پاسخ";
                sharhErjaObj.timeErja = DateTimeUtil.GetTime();
                sharhErjaObj.dateErja = UserSession.FCurrentDate;
                sharhErjaObj.user_code1 = GlUtils.Cnv2Int(UserInfo.Code);
                sharhErjaObj.user_code2 = sharhErjaObj.user_code1;
                sharhErjaObj.Insert(outObj, conn, trn);
            }

        }
        //Constants
        public const string fld_ShomSabt = "Shom_Sabt";
        public const string fld_ShomAtfi = "Shom_Atfi";
        public const string fld_DateAtfi = "Date_Atfi";
        public const string fld_Change = "Change";
        public const string fld_TextShape = "TEXT_SHAPE";
        /// <summary>
        /// Unlike the field-name constants above, this one names a table.
        /// </summary>
        public const string tbl_ShomSabtInput = "ShomSabtInput";
    }

}
