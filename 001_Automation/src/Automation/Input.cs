/*
 * Holds one routing row of an incoming letter and moves it between the object and table Input.
 * Load backs every loading constructor: it reads the first row that matches the number and the
 * optional receiver and serial, ordered by serial and then receiver. It always builds the referral
 * note, and with withDetails it also reads the pages, attachments and receiver list. Columns and
 * AddFields pair the shared letter fields with parameters, so the insert and both field updates
 * write the same list. Referral, removing a receiver and clearing history run stored procedures.
 * Most statements compare the trimmed SHOM_SABT, so padding in stored numbers does not stop a
 * match.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Pririnex.Utility.DateTimeSuit;

namespace Automation
{
    /// <summary>
    /// One routing row of an incoming letter (table Input): the letter SHOM_SABT as held by
    /// LOCATION for the receiver GIRANDE, with its serial.
    /// </summary>
    [Serializable]
    public class Input
    {
        public string SHOM_SABT { get; set; }
        public string SABT_DATE { get; set; }
        public int GIRANDE { get; set; }
        public int SerialNo { get; set; }
        public int USER_CODE { get; set; }
        /// <summary>
        /// Defaults to 1 in the constructor; ErjaAgain also sets 1 before it stores the copy's
        /// state.
        /// </summary>
        public byte VAZ_NAMEH { get; set; }
        /// <summary>
        /// Kept as text and defaults to "0"; Insert also sends "0" when it is null.
        /// </summary>
        public string Dakheli { get; set; }
        /// <summary>For an internal letter, the number of the outgoing letter it was made from; empty otherwise.</summary>
        public string DakheliOutPutShomSabt { get; set; }
        public Input_Matn InpMath { get; set; }
        public Output Outp { get; set; }

        public byte NOE_NAMEH { get; set; }
        public string SHOM_NAME { get; set; }
        public string TAR_NAMEH { get; set; }
        public int SNDR_TYPE { get; set; }
        public string sender_name { get; set; }
        public byte SendMethod { get; set; }
        public int LOCATION { get; set; }
        public string IN_DATE { get; set; }
        public string SABT_TIME { get; set; }
        public string SHARH_PAY { get; set; }
        public byte ATPAY { get; set; }
        public string MOZOU1 { get; set; }
        public string KholaseMokatebe { get; set; }
        public string KALEMAT { get; set; }
        public string CLASS_COD { get; set; }
        public bool MARK { get; set; }
        public bool MailRead { get; set; }
        public string Unit_Code { get; set; }
        public string TotalErjaCode { get; set; }
        public string ActivateDate { get; set; }
        public string Text_Shape { get; set; }
        /// <summary>Whether this copy is a copy (رونوشت) rather than the main letter.</summary>
        public bool Roonevesht { get; set; }

        /// <summary>Whether the letter has a stored page image (MailInput).</summary>
        public bool MatnIsValid
        {
            // False while InpMath is null, so callers need no null check of their own.
            get { return InpMath != null && InpMath.MatnIsValid; }
        }

        /// <summary>Every receiver of the letter: Girande and GirandeName.</summary>
        public DataTable dtGirande_All { get; set; }
        /// <summary>This copy's running referral text.</summary>
        public Input_SharhErjaIn SharheErjaIn { get; set; }
        public Input_AttachedFiles InpAttachedFiles { get; set; }

        /// <summary>
        /// Collections start empty rather than null, so a page can fill a new letter without
        /// checks. SABT_DATE starts as today's Persian date.
        /// </summary>
        public Input()
        {
            SHOM_SABT = string.Empty;
            SABT_DATE = DateTimeUtil.GetCurrentFarsiDate();
            VAZ_NAMEH = 1;
            Dakheli = "0";
            DakheliOutPutShomSabt = string.Empty;
            ActivateDate = string.Empty;
            InpMath = new Input_Matn { InpImageList = new System.Collections.Generic.List<byte[]>() };
            SharheErjaIn = new Input_SharhErjaIn();
            InpAttachedFiles = new Input_AttachedFiles();
            // Has no columns until Load fills it with withDetails.
            dtGirande_All = new DataTable();
        }

        /// <summary>The letter's first copy (by receiver and serial); with withDetails its pages, note, attachments and receivers too. Throws when there is no such letter.</summary>
        public Input(string ShomSabt, SqlConnection conn, SqlTransaction trn, bool withDetails)
            : this(ShomSabt, -1, -1, conn, trn, withDetails)
        {
        }

        /// <summary>As the constructor on a connection, on a database of its own; -1 takes any receiver or serial.</summary>
        public Input(string ShomSabt, string connStr, int girande, int serialNo, bool withDetails)
        {
            // The connection closes as soon as Load returns, so everything, details included, is
            // read inside. No transaction is used.
            using (SqlConnection conn = new SqlConnection(connStr))
            {
                conn.Open();
                Load(ShomSabt, girande, serialNo, conn, null, withDetails);
            }
        }

        /// <summary>The copy of the letter held for the receiver girande with that serial (-1 takes any).</summary>
        public Input(string ShomSabt, int girande, int serialNo, SqlConnection conn, SqlTransaction trn, bool withDetails)
        {
            // The caller owns conn and trn, and conn must already be open.
            Load(ShomSabt, girande, serialNo, conn, trn, withDetails);
        }

        private void Load(string ShomSabt, int girande, int serialNo, SqlConnection conn, SqlTransaction trn, bool withDetails)
        {
            // Each -1 drops its condition. For example, girande 5 and serialNo -1 give "... and
            // GIRANDE = @GIRANDE order by SerialNo, GIRANDE".
            string sql = "select * from Input where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT" + (girande >= 0 ? " and GIRANDE = @GIRANDE" : "") + (serialNo >= 0 ? " and SerialNo = @SerialNo" : "") + " order by SerialNo, GIRANDE";
            DataTable table = new DataTable();
            using (SqlCommand command = new SqlCommand(sql, conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", (ShomSabt ?? "").Trim());
                // Both parameters are added in every case; the text refers to them only when the
                // value is 0 or more.
                command.Parameters.AddWithValue("@GIRANDE", girande);
                command.Parameters.AddWithValue("@SerialNo", serialNo);
                using (SqlDataReader reader = command.ExecuteReader()) { table.Load(reader); }
            }
            // Every loading constructor throws here when nothing matches, so callers must expect
            // InvalidOperationException.
            if (table.Rows.Count == 0) throw new InvalidOperationException("No incoming letter " + ShomSabt);
            // Only the first row is used; with -1 for both filters that is the lowest serial, then
            // the lowest receiver.
            DataRow row = table.Rows[0];
            NOE_NAMEH = GlUtils.Cnv2Byte(row["NOE_NAMEH"]);
            SHOM_NAME = row["SHOM_NAME"].ToString().Trim();
            TAR_NAMEH = row["TAR_NAMEH"].ToString().Trim();
            SNDR_TYPE = GlUtils.Cnv2Int(row["SNDR_TYPE"]);
            sender_name = row["sender_name"].ToString();
            SendMethod = GlUtils.Cnv2Byte(row["SendMethod"]);
            GIRANDE = GlUtils.Cnv2Int(row["GIRANDE"]);
            LOCATION = GlUtils.Cnv2Int(row["LOCATION"]);
            SHOM_SABT = row["SHOM_SABT"].ToString().Trim();
            SerialNo = GlUtils.Cnv2Int(row["SerialNo"]);
            SABT_DATE = row["SABT_DATE"].ToString().Trim();
            IN_DATE = row["IN_DATE"].ToString().Trim();
            SABT_TIME = row["SABT_TIME"].ToString().Trim();
            USER_CODE = GlUtils.Cnv2Int(row["USER_CODE"]);
            SHARH_PAY = row["SHARH_PAY"].ToString();
            ATPAY = GlUtils.Cnv2Byte(row["ATPAY"]);
            MOZOU1 = row["MOZOU1"].ToString();
            KholaseMokatebe = row["KholaseMokatebe"].ToString();
            KALEMAT = row["KALEMAT"].ToString();
            CLASS_COD = row["CLASS_COD"].ToString().Trim();
            VAZ_NAMEH = GlUtils.Cnv2Byte(row["VAZ_NAMEH"]);
            // Cnv2Int turns a bit true into 1, so these flags read the same from a bit column or
            // an int column.
            MARK = GlUtils.Cnv2Int(row["MARK"]) == 1;
            MailRead = GlUtils.Cnv2Int(row["MailRead"]) == 1;
            Unit_Code = row["Unit_Code"].ToString().Trim();
            Dakheli = row["Dakheli"].ToString().Trim();
            TotalErjaCode = row["TotalErjaCode"].ToString();
            ActivateDate = row["ActivateDate"].ToString().Trim();
            DakheliOutPutShomSabt = row["DakheliOutPutShomSabt"].ToString().Trim();
            Text_Shape = row["Text_Shape"].ToString().Trim();
            Roonevesht = GlUtils.Cnv2Int(row["Roonevesht"]) == 1;
            // The referral note is read even without withDetails, for this receiver and serial
            // only.
            SharheErjaIn = new Input_SharhErjaIn(SHOM_SABT, conn, trn, GIRANDE, SerialNo);
            // These are reset to empty objects here, so without withDetails they are empty rather
            // than null.
            InpAttachedFiles = new Input_AttachedFiles();
            InpMath = new Input_Matn { InpImageList = new System.Collections.Generic.List<byte[]>() };
            dtGirande_All = new DataTable();
            if (!withDetails) return;
            // Pages are read only when MailInput has a row for the number; the quotes are doubled
            // because the number is pasted into the SQL. Otherwise InpMath stays the empty one
            // created above.
            if (GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select count(*) from MailInput where ltrim(rtrim(SHOM_SABT)) = '" + SHOM_SABT.Replace("'", "''") + "'", conn, trn)) > 0)
                InpMath = new Input_Matn(SHOM_SABT, conn);
            InpAttachedFiles = new Input_AttachedFiles(SHOM_SABT, conn, trn);
            // The inner join leaves out any receiver without a j_karbar row. distinct lists a
            // receiver who holds several serials only once.
            using (SqlCommand command = new SqlCommand("select distinct a.GIRANDE as Girande, b.Full_Name as GirandeName from Input a, j_karbar b where a.GIRANDE = b.Code and ltrim(rtrim(a.SHOM_SABT)) = @SHOM_SABT", conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT);
                using (SqlDataReader reader = command.ExecuteReader()) { dtGirande_All.Load(reader); }
            }
        }

        /// <summary>
        /// Each position must line up with the values array in AddFields: Columns[6] "SABT_DATE"
        /// pairs with values[6] SABT_DATE. A new column needs its value at the same index.
        /// </summary>
        private static readonly string[] Columns = { "NOE_NAMEH", "SHOM_NAME", "TAR_NAMEH", "SNDR_TYPE", "sender_name", "SendMethod", "SABT_DATE", "IN_DATE", "SHARH_PAY", "ATPAY", "MOZOU1", "KholaseMokatebe", "KALEMAT", "CLASS_COD", "VAZ_NAMEH" };

        private void AddFields(SqlCommand command)
        {
            // Null text becomes empty text, so every parameter carries a value.
            object[] values = { NOE_NAMEH, SHOM_NAME ?? "", TAR_NAMEH ?? "", SNDR_TYPE, sender_name ?? "", SendMethod, SABT_DATE ?? "", IN_DATE ?? "", SHARH_PAY ?? "", ATPAY, MOZOU1 ?? "", KholaseMokatebe ?? "", KALEMAT ?? "", CLASS_COD ?? "", VAZ_NAMEH };
            for (int i = 0; i < Columns.Length; i++) command.Parameters.AddWithValue("@" + Columns[i], values[i]);
            // @SHOM_SABT and @GIRANDE serve the WHERE clauses of the updates and the values of the
            // insert.
            command.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT.Trim());
            command.Parameters.AddWithValue("@GIRANDE", GIRANDE);
        }

        /// <summary>Adds this receiver's copy of a newly registered letter (serial 1), registered by the current user now: the registration is its first referral.</summary>
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            // A new copy always gets serial 1, the current user as registrar and the current time.
            // The registration date and time are also stored as the first referral's ERJA_DATE and
            // ERJA_TIME.
            SerialNo = 1;
            USER_CODE = GlUtils.Cnv2Int(UserInfo.Code);
            SABT_TIME = DateTimeUtil.GetTime();
            // The column list and the parameter list are built from the same Columns array, so
            // they stay in step. @SABT_DATE and @SABT_TIME are each used twice, and @USER_CODE
            // fills both USER_CODE and Erja_Code. MARK, MailRead and CHANGE start at 0, and
            // ActivateDate starts empty.
            string sql = "insert into Input (" + string.Join(", ", Columns) + ", GIRANDE, LOCATION, SHOM_SABT, SerialNo, SABT_TIME, ERJA_DATE, ERJA_TIME, USER_CODE, MARK, MailRead, CHANGE, Roonevesht, Unit_Code, Erja_Code, Dakheli, TotalErjaCode, ActivateDate, DakheliOutPutShomSabt, Text_Shape) values (@"
                + string.Join(", @", Columns) + ", @GIRANDE, @LOCATION, @SHOM_SABT, 1, @SABT_TIME, @SABT_DATE, @SABT_TIME, @USER_CODE, 0, 0, 0, @Roonevesht, @Unit_Code, @USER_CODE, @Dakheli, @TotalErjaCode, '', @DakheliOutPutShomSabt, @Text_Shape)";
            using (SqlCommand command = new SqlCommand(sql, conn, trn))
            {
                AddFields(command);
                command.Parameters.AddWithValue("@LOCATION", LOCATION);
                command.Parameters.AddWithValue("@SABT_TIME", SABT_TIME);
                command.Parameters.AddWithValue("@USER_CODE", USER_CODE);
                command.Parameters.AddWithValue("@Unit_Code", Unit_Code ?? "");
                command.Parameters.AddWithValue("@Dakheli", Dakheli ?? "0");
                command.Parameters.AddWithValue("@TotalErjaCode", TotalErjaCode ?? "");
                command.Parameters.AddWithValue("@DakheliOutPutShomSabt", DakheliOutPutShomSabt ?? "");
                command.Parameters.AddWithValue("@Roonevesht", Roonevesht);
                command.Parameters.AddWithValue("@Text_Shape", Text_Shape ?? "");
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Writes the letter's fields to the copies held for this receiver (GIRANDE).</summary>
        public void UpdateInDabirkhane(SqlConnection conn, SqlTransaction trn, Input oldInput, bool withDetails)
        {
            // Changes every serial this receiver holds of the letter, but not other receivers'
            // copies. @GIRANDE comes from AddFields.
            Update("update Input set " + string.Join(", ", Array.ConvertAll(Columns, c => c + " = @" + c)) + " where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT and GIRANDE = @GIRANDE", conn, trn);
        }

        /// <summary>Writes the letter's fields to every copy of the letter, once its receivers are settled.</summary>
        public void ModifyInDabirkhane(SqlConnection conn, SqlTransaction trn, Input oldInput, bool withDetails)
        {
            // Has no receiver condition, so every routing row of the letter gets the same fields.
            // The @GIRANDE that AddFields adds goes unused here.
            Update("update Input set " + string.Join(", ", Array.ConvertAll(Columns, c => c + " = @" + c)) + " where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT", conn, trn);
        }

        /// <summary>
        /// Shared by both field updates; only the WHERE clause passed in differs.
        /// </summary>
        private void Update(string sql, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand(sql, conn, trn))
            {
                AddFields(command);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Writes this copy's state: archived temporarily (MARK) until ActivateDate, read, its state and type.</summary>
        public void Update(SqlConnection conn, SqlTransaction trn, bool withDetails)
        {
            // Changes just the one row that the number, receiver and serial pick. Those three must
            // still match the row that was loaded.
            using (SqlCommand command = new SqlCommand("update Input set MARK = @MARK, ActivateDate = @ActivateDate, MailRead = @MailRead, VAZ_NAMEH = @VAZ_NAMEH, NOE_NAMEH = @NOE_NAMEH where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT and GIRANDE = @GIRANDE and SerialNo = @SerialNo", conn, trn))
            {
                command.Parameters.AddWithValue("@MARK", MARK);
                command.Parameters.AddWithValue("@ActivateDate", ActivateDate ?? "");
                command.Parameters.AddWithValue("@MailRead", MailRead);
                command.Parameters.AddWithValue("@VAZ_NAMEH", VAZ_NAMEH);
                command.Parameters.AddWithValue("@NOE_NAMEH", NOE_NAMEH);
                command.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT.Trim());
                command.Parameters.AddWithValue("@GIRANDE", GIRANDE);
                command.Parameters.AddWithValue("@SerialNo", SerialNo);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Puts a letter that was archived back in circulation: this copy is in progress again, and
        /// the receivers (comma-separated codes) get it with the order, the user keeping his copy.
        /// </summary>
        public string ErjaAgain(string receivers, bool roonevesht, string order)
        {
            // The state is stored on its own connection before Erja opens another one. Because the
            // two share no transaction, the state stays stored whatever Erja returns.
            VAZ_NAMEH = 1;
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            {
                conn.Open();
                Update(conn, null, false);
            }
            // roonevesht becomes girOut 1 or 0. exitFromCartable false keeps the user's copy in
            // the cartable. There is no follow-up date, and the archive folder is 0.
            return Erja(receivers, roonevesht ? 1 : 0, false, order, null, 0);
        }

        /// <summary>Marks this copy read (or unread) for its holder.</summary>
        public void SetVisited(bool visited, SqlConnection conn)
        {
            using (SqlCommand command = new SqlCommand("update Input set MailRead = @MailRead where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT and GIRANDE = @GIRANDE and SerialNo = @SerialNo", conn))
            {
                command.Parameters.AddWithValue("@MailRead", visited);
                command.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT.Trim());
                command.Parameters.AddWithValue("@GIRANDE", GIRANDE);
                command.Parameters.AddWithValue("@SerialNo", SerialNo);
                command.ExecuteNonQuery();
            }
            // Set only after the statement succeeds, so an exception leaves the old value.
            MailRead = visited;
        }

        /// <summary>
        /// A number typed for a new letter must be free: not used by a letter, and reserved in the
        /// list of free numbers. Returns an empty string, or why the number can't be used.
        /// </summary>
        public static string CheckShomSabt(string ShomSabt, System.Web.UI.WebControls.ListBox lstFreeNumbers, SqlConnection conn, SqlTransaction trn)
        {
            // The used-number test comes first, so a number that is both used and listed as free
            // is rejected.
            using (SqlCommand command = new SqlCommand("select count(*) from Input where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT", conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                if (GlUtils.Cnv2Int(command.ExecuteScalar()) > 0) return "شماره ثبت " + ShomSabt.Trim() + " قبلا استفاده شده است";
            }
            foreach (System.Web.UI.WebControls.ListItem item in lstFreeNumbers.Items)
                if (GlUtils.NumFarzin2Latin(item.Text).Trim() == ShomSabt.Trim()) return string.Empty;
            return "شماره ثبت " + ShomSabt.Trim() + " جزو شماره های آزاد نیست";
        }

        /// <summary>The letter's scanned pages (a List of byte[]), from the database of the connection string.</summary>
        public static object GetInputImages(string connStr, string ShomSabt)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            {
                conn.Open();
                // The images are read before the connection is disposed, and the list is returned
                // typed as object.
                return new Input_Matn(ShomSabt.Trim(), conn).InpImageList;
            }
        }

        /// <summary>The user's temporarily archived letters whose date has come return to the cartable.</summary>
        public static void MoveFromTmpArchiveToCurrentInbox()
        {
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand command = new SqlCommand("update Input set MARK = 0 where LOCATION = @LOCATION and MARK = 1 and ActivateDate <> '' and ActivateDate <= @Today", conn))
            {
                // LOCATION equal to the user's code selects the letters the user holds.
                command.Parameters.AddWithValue("@LOCATION", GlUtils.Cnv2Int(UserInfo.Code));
                command.Parameters.AddWithValue("@Today", UserSession.FCurrentDate);
                conn.Open();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Refers this copy of the letter (SHOM_SABT, GIRANDE, SerialNo) from the current user to
        /// each receiver of the comma-separated list, through POASP_ErjaeNameVarede. Returns the
        /// message the page shows.
        /// </summary>
        public string Erja(string receivers, int girOut, bool exitFromCartable, string order, object followUpDate, int archiveFolder)
        {
            // When Karbar_Janeshinkonande is set, UserSession.Karbar is sent as the substitute;
            // otherwise the procedure gets code 0 and an empty name.
            j_Karbar substitute = UserSession.Karbar_Janeshinkonande == null ? null : (j_Karbar)UserSession.Karbar;
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand command = new SqlCommand("POASP_ErjaeNameVarede", conn))
            {
                command.CommandType = CommandType.StoredProcedure;
                // Declared as an Output parameter, so the message depends on the procedure setting
                // it. 0 means success, and Cnv2Int also reads DBNull as 0.
                SqlParameter result = command.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
                result.Direction = ParameterDirection.Output;
                command.Parameters.Add("@KodeKarbareJari", SqlDbType.Int).Value = GlUtils.Cnv2Int(UserInfo.Code);
                command.Parameters.Add("@NameKarbareJari", SqlDbType.NVarChar, 70).Value = UserInfo.FullName;
                command.Parameters.Add("@ShomareSabt", SqlDbType.NVarChar, 20).Value = SHOM_SABT;
                command.Parameters.Add("@Girande", SqlDbType.Int).Value = GIRANDE;
                command.Parameters.Add("@KodeJaneshin", SqlDbType.Int).Value = substitute == null ? 0 : substitute.Code;
                command.Parameters.Add("@NameJaneshin", SqlDbType.NVarChar, 70).Value = substitute == null ? string.Empty : substitute.Full_Name;
                // The comma-separated list is passed as one text; the procedure splits it.
                command.Parameters.Add("@Girandegan", SqlDbType.NVarChar, -1).Value = receivers;
                command.Parameters.Add("@KhoroojAzKartabl", SqlDbType.Bit).Value = exitFromCartable;
                // A null follow-up date is sent as DBNull.
                command.Parameters.Add("@TarikhePeigiri", SqlDbType.NVarChar, 10).Value = followUpDate ?? DBNull.Value;
                command.Parameters.Add("@TarikheRooz", SqlDbType.NVarChar, 10).Value = UserSession.FCurrentDate;
                command.Parameters.Add("@Saat", SqlDbType.NVarChar, 8).Value = DateTimeUtil.GetTime();
                command.Parameters.Add("@DastooreErja", SqlDbType.NVarChar, -1).Value = order ?? string.Empty;
                // Tells the procedure which serial of this receiver's copy is being referred.
                command.Parameters.Add("@CurrentSerial", SqlDbType.Int).Value = SerialNo;
                command.Parameters.Add("@BayganiShakhsi", SqlDbType.Int).Value = archiveFolder;
                // Any nonzero girOut marks the new copies as copies rather than main letters.
                command.Parameters.Add("@Roonevesht", SqlDbType.Bit).Value = girOut != 0;
                conn.Open();
                command.ExecuteNonQuery();
                return GlUtils.Cnv2Int(result.Value) == 0 ? "نامه ارجاع شد." : "خطا ! ارجاع انجام نشد.";
            }
        }

        /// <summary>Removes one receiver's copy of the letter and its referral notes (POASP_DeleteGirandeVarede).</summary>
        public static void DeleteThisGirande(string ShomSabt, int Girande, SqlConnection Conn, SqlTransaction trn)
        {
            // Runs inside the caller's transaction, so a rollback there restores the copy.
            using (SqlCommand command = new SqlCommand("POASP_DeleteGirandeVarede", Conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@ShomareSabteVarede", SqlDbType.NVarChar, 20).Value = ShomSabt.Trim();
                command.Parameters.Add("@GirandeVarede", SqlDbType.Int).Value = Girande;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Removes the letter's references, follow-ups and scans (POASP_DeleteAtfiPayroMailInput) and its attachments, which the edit stores again.</summary>
        public static void DeleteAtfiPayroMailInputHistory(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            // Both deletes share the caller's transaction: the procedure first, then the
            // attachments in FileInput. They are committed or rolled back together.
            using (SqlCommand command = new SqlCommand("POASP_DeleteAtfiPayroMailInput", Conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@ShomareSabteVarede", SqlDbType.NVarChar, 20).Value = ShomSabt.Trim();
                command.ExecuteNonQuery();
            }
            using (SqlCommand command = new SqlCommand("delete from FileInput where ltrim(rtrim(ShomSabt)) = @ShomSabt", Conn, trn))
            {
                command.Parameters.AddWithValue("@ShomSabt", ShomSabt.Trim());
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Every routing row of the letter.</summary>
        public static DataTable GetDataTable(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            // No ORDER BY is given, so the row order is whatever the database returns.
            using (SqlCommand command = new SqlCommand("select * from Input where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT", Conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                DataTable table = new DataTable();
                using (SqlDataReader reader = command.ExecuteReader()) { table.Load(reader); }
                return table;
            }
        }
    }
}
