/*
 * Maps one row of the Output table to an object, loading it by SHOM_SABT or by the TYPE_CODE,
 * TYPE_DATE and TYPE_TIME triple, and writing it back through parameterized INSERT and UPDATE
 * statements or deletion stored procedures. Every loading constructor goes through GetData, which
 * fills the fields from the first matching row. On request, GetData also builds the related
 * objects: JKarbar_Signer, department, OutParafTable, position, referral notes, attachments,
 * OutMatn, recipients, OutAtfi, OutPayro and CLASS_NAME. The workflow methods ResetSignCycle,
 * ResetMainSigner, SetOutDocPosition and GetReturnUserList walk OutParafTable, so they need that
 * full load first. Writes take the caller's connection and transaction, so several calls can
 * commit or roll back together.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI.WebControls;

using DateTimeUtil = Pririnex.Utility.DateTimeSuit.DateTimeUtil;


using Automation;
using Automation.CSCode;
using Automation.CSCode.DBManager;


namespace Automation{
	/// <summary>
	/// Marked serializable, so every object held in its properties, such as OutParafTable, OutMatn
	/// and JKarbar_Signer, is serialized along with it.
	/// </summary>
	[Serializable]
	public class Output{
		#region Fields
			private string sHOM_SABTField;
			private int sABT_CODEField;
			private string sABT_TIMEField;
			private string sABT_DATEField;
			private int tYPE_CODEField;
			private string tYPE_TIMEField;
			private string tYPE_DATEField;
			private int eMZA_CODEField;
			private string eMZA_TIMEField;
			private string eMZA_DATEField;
			private int eMZAField;
			private bool sABTField;
			private byte vAZ_NAMEHField;
			private byte SendStatusField;
			/// <summary>
			/// Backs the Priority property; Insert and Update write it to the NOE_NAME column, not
			/// to a column named Priority.
			/// </summary>
			private int nOE_NAMEField;
			private string mOZOUField;
			private string kholaseMokatebeField;
			private string kALEMATField;
			private byte nomokField;
			private byte nosendField;
			private string sHARH_PAYField;
			private string cLASS_CODField;
			private bool eSLAHIField;
			private int tAMAMField;
			private bool mailReadField;
			private int cHANGEField;
			private int fORMNOField;
			private eMatnType text_ShapeField;
			private byte responseFlagField;
			private int eslahCodeField;
		#endregion

		#region Properties
			/// <summary>
			/// The getter trims, so AlreadyExist and the SQL built from SHOM_SABT see no
			/// surrounding spaces. This setter and those of TYPE_CODE, TYPE_TIME and TYPE_DATE also
			/// copy the value into OutMatn, so OutMatn must not be null when they are assigned.
			/// </summary>
			public string SHOM_SABT { get { return sHOM_SABTField.Trim(); } set { sHOM_SABTField = value; OutMatn.shom_sabt = value; } }
			public string SABT_DATE { get { return sABT_DATEField; } set { sABT_DATEField = value; } }
			public int TYPE_CODE { get { return tYPE_CODEField; } set { tYPE_CODEField = value; OutMatn.type_code = value; } }
			public string TYPE_TIME { get { return tYPE_TIMEField; } set { tYPE_TIMEField = value; OutMatn.type_time = value; } }
			public string TYPE_DATE { get { return tYPE_DATEField; } set { tYPE_DATEField = value; OutMatn.type_date = value; } }
			public int EMZA_CODE { get { return eMZA_CODEField; } set { eMZA_CODEField = value; } }
			public string EMZA_TIME { get { return eMZA_TIMEField; } set { eMZA_TIMEField = value; } }
			public string EMZA_DATE { get { return eMZA_DATEField; } set { eMZA_DATEField = value; } }
			public int EMZA { get { return eMZAField; } set { eMZAField = value; } }
			public int SABT_CODE { get { return sABT_CODEField; } set { sABT_CODEField = value; } }
			public string SABT_TIME { get { return sABT_TIMEField; } set { sABT_TIMEField = value; } }
			public bool SABT { get { return sABTField; } set { sABTField = value; } }
			public byte VAZ_NAMEH { get { return vAZ_NAMEHField; } set { vAZ_NAMEHField = value; } }
			public byte SendStatus { get { return SendStatusField; } set { SendStatusField = value; } }
			public int Priority { get { return nOE_NAMEField; } set { nOE_NAMEField = value; } }
			public string MOZOU { get { return mOZOUField; } set { mOZOUField = value; } }
			public string KholaseMokatebe { get { return kholaseMokatebeField; } set { kholaseMokatebeField = value; } }
			public string KALEMAT { get { return kALEMATField; } set { kALEMATField = value; } }
			public byte nomok { get { return nomokField; } set { nomokField = value; } }
			public byte nosend { get { return nosendField; } set { nosendField = value; } }
			public string SHARH_PAY { get { return sHARH_PAYField; } set { sHARH_PAYField = value; } }
			public string CLASS_COD { get { return cLASS_CODField; } set { cLASS_CODField = value; } }
			/// <summary>
			/// Filled only by a full load in GetData, from CLASS_COD through j_clasman; otherwise
			/// it stays null.
			/// </summary>
			public string CLASS_NAME { get; set; }
			public bool ESLAHI { get { return eSLAHIField; } set { eSLAHIField = value; } }
			public int TAMAM { get { return tAMAMField; } set { tAMAMField = value; } }
			public bool MailRead { get { return mailReadField; } set { mailReadField = value; } }
			public int CHANGE { get { return cHANGEField; } set { cHANGEField = value; } }
			public int FORMNO { get { return fORMNOField; } set { fORMNOField = value; } }
			public eMatnType Text_Shape { get { return text_ShapeField; } set { text_ShapeField = value; } }
			public byte ResponseFlag { get { return responseFlagField; } set { responseFlagField = value; } }
			public int EslahCode { get { return eslahCodeField; } set { eslahCodeField = value; } }
			/// <summary>
			/// Holds the text that Insert always writes after the Output row, and that Update
			/// writes only when Text_Shape is eMatnType.Doc.
			/// </summary>
			public Output_Matn OutMatn { get; set; }
			/// <summary>
			/// Set only by a full load, and even then only in the branches chosen in GetData; it
			/// stays null otherwise, and the department lookup is skipped.
			/// </summary>
			public j_Karbar JKarbar_Signer { get; set; }
			/// <summary>
			/// Built by GetData as one recipient per line, with every "/" inside a recipient also
			/// turned into a line break.
			/// </summary>
			public string Girande_all { get; set; }
			public string GirandeRoo_all { get; set; }
			public string AllParafkonandeToPrint { get; set; }
			public string AttachedFilesName { get; set; }
			public bool PrintWithEmzaImage { get; set; }
			public string AtPayShom { get; set; }
			public string DepartmentCode { get; set; }
			public string DepartmentName { get; set; }
			public string CurrentOutDocPositionName { get; set; }
			/// <summary>
			/// Holds the SignerCode of the first unsigned OutParafTable row, or -1 when the
			/// position is the TYPE_CODE user's.
			/// </summary>
			public int CurrentOutDocPositionCode { get; set; }
			public Output_ParafTable OutParafTable { get; set; }
			public Output_AttachedFiles OutAttachedFiles { get; set; }
			public Output_Atfi OutAtfi { get; set; }
			public Output_Payro OutPayro { get; set; }
			public Output_SharhErja outSharhErja { get; set; }
		#endregion

		#region Constructors
			/// <summary>
			/// Builds a new in-memory record for Insert without touching the database.
			/// </summary>
			public Output(){
				// Target-typed new, so this calls the Output_AttachedFiles constructor with a null
				// argument.
				OutAttachedFiles = new(null);
				// Created before any property is assigned, because the SHOM_SABT and TYPE_*
				// setters copy into OutMatn.
				OutMatn = new Output_Matn();
				this.sHOM_SABTField = String.Empty;
				// SABT_CODE and EMZA_CODE start at -1, while EMZA starts at 0; Insert writes these
				// values as they stand unless the caller sets others.
				this.sABT_CODEField = -1;
				this.sABT_DATEField = string.Empty;
				this.sABT_TIMEField = string.Empty;
				this.nosend = 1;
				this.EMZA = 0;
				this.eMZA_CODEField = -1;
				this.EMZA_DATE = string.Empty;
				this.EMZA_TIME = string.Empty;
				this.ESLAHI = false;
				this.TAMAM = 1;
				this.SABT = false;
				this.kALEMATField = string.Empty;
				this.sHARH_PAYField = string.Empty;
				this.kholaseMokatebeField = string.Empty;
				this.cLASS_CODField = "0";
				this.text_ShapeField = eMatnType.Doc;
				this.vAZ_NAMEHField = 1;
			}
			/// <summary>
			/// Reads inside the caller's connection and transaction. ShomSabt is trimmed here and
			/// the stored column is trimmed in SQL, so " 42 " matches a stored "42 ".
			/// </summary>
			public Output(string ShomSabt,SqlConnection Conn, SqlTransaction trn, bool WithAllDependencies = false){
                // A blank number loads nothing. The number becomes empty, and every other field
                // keeps its language default.
                this.sHOM_SABTField = String.Empty;
                if (ShomSabt.Trim() != String.Empty){
                    var FillQuery = $"select * from Output where ltrim(rtrim(SHOM_SABT))='{EscapeSql(ShomSabt.Trim())}'";
                    GetData(FillQuery, WithAllDependencies, Conn,trn);
                }
            }
			/// <summary>
			/// Matches the triple exactly; TypeDate and TypeTime are not trimmed on either side,
			/// unlike the SHOM_SABT lookups.
			/// </summary>
			public Output(int TypeCode ,string TypeDate, string TypeTime, SqlConnection Conn, SqlTransaction trn, bool WithAllDependencies = false){
                var FillQuery = $"select * from Output where Type_Code={TypeCode.ToString()} AND Type_Date='{EscapeSql(TypeDate)}' AND Type_Time='{EscapeSql(TypeTime)}'";
                GetData(FillQuery, WithAllDependencies, Conn,trn);
			}
			/// <summary>
			/// Opens its own connection from ConnStr and closes it when the using block ends, with
			/// no transaction. All reads, including those of a full load, happen while it is open.
			/// ShomSabt is not trimmed on this path, so " 42" does not match a stored "42".
			/// </summary>
			public Output(string ShomSabt, string ConnStr, bool WithAllDependencies = false){
                string FillQuery = $"select * from Output where ltrim(rtrim(SHOM_SABT))='{EscapeSql(ShomSabt)}'";
                using (SqlConnection Conn = new SqlConnection(ConnStr))
                {
                    Conn.Open();
                    GetData(FillQuery,WithAllDependencies, Conn,null);
                }
            }
		#endregion

		#region Methods
			/// <summary>
			/// Runs commandText, reads only the first row and copies each column straight into its
			/// backing field. Because the setters are bypassed, OutMatn is not touched here. With
			/// WithAllDependencies, it then builds the related objects in an order where later
			/// steps use what earlier ones set.
			/// </summary>
			private void GetData(string commandText, bool WithAllDependencies, SqlConnection Conn, SqlTransaction trn){
                using (SqlCommand DbCommand = new SqlCommand(commandText, Conn))
                {
                    if(trn != null)
                        DbCommand.Transaction = trn;
                    // SingleRow tells the provider that only one row is wanted; if several rows
                    // share the key, the first one returned wins.
                    using (SqlDataReader dr = DbCommand.ExecuteReader(CommandBehavior.SingleRow))
                    {
						dr.Read();
                        sHOM_SABTField = dr["sHOM_SABT"].ToString();
                        sABT_CODEField = GlUtils.Cnv2Int(dr["sABT_CODE"]);
                        sABT_DATEField = dr["sABT_DATE"].ToString();
                        sABT_TIMEField = dr["sABT_TIME"].ToString();
                        tYPE_CODEField = GlUtils.Cnv2Int(dr["tYPE_CODE"]);
                        tYPE_TIMEField = dr["tYPE_TIME"].ToString();
                        tYPE_DATEField = dr["tYPE_DATE"].ToString();
                        eMZA_CODEField = GlUtils.Cnv2Int(dr["eMZA_CODE"]);
                        eMZA_TIMEField = dr["eMZA_TIME"].ToString();
                        eMZA_DATEField = dr["eMZA_DATE"].ToString();
                        // The column is read through Cnv2Byte and widened into the int field
                        // eMZAField.
                        eMZAField = GlUtils.Cnv2Byte(dr["eMZA"]);
                        // sABT, eSLAHI and mailRead are bit columns turned into bool with
                        // Convert.ToBoolean.
                        sABTField = Convert.ToBoolean(dr["sABT"]);
                        vAZ_NAMEHField = GlUtils.Cnv2Byte(dr["vAZ_NAMEH"]);
                        SendStatusField = GlUtils.Cnv2Byte(dr["SendStatus"]);
                        nOE_NAMEField = GlUtils.Cnv2Int(dr["nOE_NAME"]);
                        mOZOUField = dr["mOZOU"].ToString();
                        kholaseMokatebeField = dr["kholaseMokatebe"].ToString();
                        kALEMATField = dr["kALEMAT"].ToString();
                        nomokField = GlUtils.Cnv2Byte(dr["nomok"]);
                        nosendField = GlUtils.Cnv2Byte(dr["nosend"]);
                        sHARH_PAYField = dr["sHARH_PAY"].ToString();
                        cLASS_CODField = dr["cLASS_COD"].ToString();
                        eSLAHIField = Convert.ToBoolean(dr["eSLAHI"]);
                        tAMAMField = GlUtils.Cnv2Int(dr["tAMAM"]);
                        mailReadField = Convert.ToBoolean(dr["mailRead"]);
                        cHANGEField = GlUtils.Cnv2Int(dr["cHANGE"]);
                        fORMNOField = GlUtils.Cnv2Int(dr["fORMNO"]);
                        // The stored integer is cast straight to eMatnType, so a value with no
                        // matching member still casts without error.
                        text_ShapeField = (eMatnType)GlUtils.Cnv2Int(dr["text_Shape"]);
                        responseFlagField = GlUtils.Cnv2Byte(dr["responseFlag"]);
                        eslahCodeField = GlUtils.Cnv2Int(dr["eslahCode"]);
                    }
                }
				// Everything below runs only for a full load and issues further queries on the
				// same Conn and trn.
				if (WithAllDependencies){
                    // With no substitute in the session, the signer is the j_Karbar whose code is
                    // EMZA_CODE.
                    if (UserSession.Karbar_Janeshinkonande == null)
                    {
                        JKarbar_Signer = new j_Karbar(this.EMZA_CODE, Conn, trn);
                    }
                    else
                    {
                        // With a substitute in the session, the signer is loaded only when
                        // UserInfo.ReplacementCode equals the code of the session's j_Karbar.
                        // Otherwise JKarbar_Signer keeps its prior value, which is null on a
                        // freshly constructed object.
                        if (UserInfo.ReplacementCode == GlUtils.Cnv2Int(((j_Karbar)UserSession.Karbar).Code))
                            JKarbar_Signer = new j_Karbar(UserInfo.ReplacementCode, Conn, trn);
                    }


                        DepartmentCode = string.Empty;
                        DepartmentName = string.Empty;
                        // The query returns code and name joined by ';'. With no signer, o is
                        // null, and both department fields stay empty.
                        object o = JKarbar_Signer == null ? null : GlUtils.ExecuteScalar($"select (DepartmentCode+';'+ DepartmentName) as Department from OrganizationTree where unit_code = '{EscapeSql(Convert.ToString(JKarbar_Signer.Unit_Code))}'", Conn, trn);
                        if (o != null && o != DBNull.Value)
                        {
                            // Example: "12;Sales" splits into DepartmentCode "12" and
                            // DepartmentName "Sales"; each part is trimmed.
                            string[] myArr = o.ToString().Split(';');
                            DepartmentCode = myArr[0].Trim();
                            DepartmentName = myArr[1].Trim();
                        }

                    // Must come before SetOutDocPosition, which walks
                    // OutParafTable.OutParafCollection to find the first unsigned row.
                    OutParafTable = new Output_ParafTable(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME, this, Conn, trn);

                    SetOutDocPosition(Conn,trn);

                    outSharhErja = new Output_SharhErja();
                    // The referral history is gathered for this record through SetSharheErja_All,
                    // using the fields GetData just set.
                    outSharhErja.SetSharheErja_All(this, Conn, trn);

                    OutAttachedFiles = new Output_AttachedFiles(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME, Conn, trn);

                    // Replaces the empty OutMatn with one built from this loaded object, so later
                    // setter calls copy into the loaded text object.
                    OutMatn = new Output_Matn(this, Conn);

                    this.Girande_all = String.Empty;
                    // Each row adds its GirandeAshkhas plus a newline. The trailing newline is
                    // then cut off, and only when at least one row exists, because Remove on an
                    // empty string would throw.
                    foreach (DataRow dr in j_Girande.GetDataTable_GirAsli(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME, Conn).Rows){
                        this.Girande_all += dr["GirandeAshkhas"].ToString() + Environment.NewLine;
                    }
                    if (this.Girande_all != string.Empty)
                        this.Girande_all = this.Girande_all.Remove(this.Girande_all.Length - Environment.NewLine.Length);
                    // Example: rows "A/B" and "C" become "A/B" + newline + "C", then "A", "B" and
                    // "C" on separate lines.
                    this.Girande_all = this.Girande_all.Replace("/", Environment.NewLine);


                    this.GirandeRoo_all = String.Empty;
                    foreach (DataRow dr in j_Girande.GetDataTable_GirRoonevesht(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME, Conn).Rows){
                        this.GirandeRoo_all += dr["GirandeAshkhas"].ToString() + Environment.NewLine;
                    }
                    if (this.GirandeRoo_all != string.Empty)
                        this.GirandeRoo_all = this.GirandeRoo_all.Remove(this.GirandeRoo_all.Length - Environment.NewLine.Length);
                    this.GirandeRoo_all = this.GirandeRoo_all.Replace("/", Environment.NewLine);

                    AtPayShom = string.Empty;
                    // nomok 2 loads OutAtfi, 3 loads OutPayro, and 4 loads both; any other value
                    // leaves both null and AtPayShom empty.
                    if (this.nomok == 2 || this.nomok == 4){
                        this.OutAtfi = new Output_Atfi(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME,Conn, trn);
                        // AtPayShom takes SHOM_ATFI from the first row of dtAllAtfi only.
                        AtPayShom = this.OutAtfi.dtAllAtfi.Rows[0]["SHOM_ATFI"].ToString();
                    }

                    if (this.nomok == 3 || this.nomok == 4){
                        this.OutPayro=new Output_Payro(this.TYPE_CODE, this.TYPE_DATE, this.TYPE_TIME,Conn, trn);
                    }

                    // CLASS_NAME is looked up from CLASS_COD last, once all other dependencies are
                    // in place.
                    this.CLASS_NAME = new j_clasman(this.CLASS_COD, Conn, 30).Class_name;
                }
			}
		#endregion
		
		#region Static
		/// <summary>
		/// Returns a fixed Code/Name table of three text-shape choices: no text, typed, and image.
		/// </summary>
		public static DataTable GetTextShapeDataTable(){
				DataTable dt = new DataTable();
				// Code is a string column, so the ints 0, 1 and 2 added below are stored as "0",
				// "1" and "2".
				dt.Columns.Add("Code", typeof(string));
				dt.Columns.Add("Name", typeof(string));
				dt.Rows.Add(0, "بدون متن");
				dt.Rows.Add(1, "تايپي");
				dt.Rows.Add(2, "تصويري");
				return dt;
			}
			
			/// <summary>
			/// Returns an empty string when FreeShomSabt passes every check, or else the first
			/// failing message. maxShomSabt comes from the database inside the caller's
			/// transaction.
			/// </summary>
			public static string CheckShomSabt(string FreeShomSabt, ListBox FreeNoList,SqlConnection Conn, SqlTransaction trn){
				string message = String.Empty;
				int maxShomSabt;

				// Casts every SHOM_SABT to int and takes the largest. isnull turns an empty table
				// into 0.
				maxShomSabt = (int)GlUtils.ExecuteScalar("SELECT isnull (MAX(cast(SHOM_SABT as int)),0) FROM  output ", Conn, trn);
				int FreeShomSabtInt = GlUtils.Cnv2Int(FreeShomSabt);
				// Checks run in order. With max 120: "130" fails the first check; "0", or text
				// that Cnv2Int turns into 0, fails the second; "95" passes only if it is in
				// FreeNoList. With an empty table, every positive number fails the first check.
				if (FreeShomSabtInt > maxShomSabt)
					message = "شماره ثبت غیر مجاز!";
				else if (FreeShomSabtInt <= 0)
					message = "شماره ثبت بایستی عددی و بزرگتر از صفر باشد!";
				else if (!IsInFreeList(FreeShomSabt,FreeNoList))
					message = "این شماره در لیست شماره های آزاد نیست";
				return message;
			}
			/// <summary>
			/// Scans FreeNoList in order and stops at the first match; an empty list gives false.
			/// </summary>
			public static bool IsInFreeList(string ShomSabt,ListBox FreeNoList)
			{
				bool rslt = false;
				// إعتبار سنجي شماره ثبت از بين موارد آزاد
				for (int i = 0; i <= (FreeNoList.Items.Count - 1); i++)
				{
					// ShomSabt is passed through GlUtils.Num2Farsi before comparison, so item
					// texts must be in the form that call produces; both sides are trimmed.
					if (GlUtils.Num2Farsi(ShomSabt).Trim() == FreeNoList.Items[i].Text.Trim())
					{
						rslt = true;
						break;
					}
				}
				return rslt;
			}
			/// <summary>
			/// Sets ResponseFlag to 3 on the Output row whose trimmed SHOM_SABT equals the trimmed
			/// Input_ShomAtfi.
			/// </summary>
			public static void SetResponsed(string Input_ShomAtfi,SqlConnection conn, SqlTransaction trn){
				string cmdQuery = $"update output set ResponseFlag=3 where ltrim(rtrim(SHOM_SABT))='{EscapeSql(Input_ShomAtfi.Trim())}'";
				GlUtils.ExecuteNonQuery(conn, cmdQuery, trn);
			}
			/// <summary>
			/// Returns a small column subset for one SHOM_SABT, read through TableHandler on the
			/// given connection.
			/// </summary>
			public static DataTable GetDataTable(string ShomSabt, SqlConnection conn){
				string cmdQuery = $"SELECT EMZA_CODE,type_time,type_date,type_code,SABT_DATE,FormNo,Text_Shape, nomok  FROM Output WHERE ltrim(rtrim(SHOM_SABT))='{EscapeSql(ShomSabt.Trim())}' ";
				DataTable dt = new TableHandler(conn, "Output", cmdQuery).Table;
				return dt;
			}
			public static DataTable GetDataTable(string ShomSabt)
			{
                string cmdQuery = $"SELECT EMZA_CODE,type_time,type_date,type_code,SABT_DATE,FormNo,Text_Shape, nomok  FROM Output WHERE ltrim(rtrim(SHOM_SABT))='{EscapeSql(ShomSabt.Trim())}' ";
                // Same query as the overload above, but the connection string comes from the
                // current HTTP session's "ConnStr" entry, so it only works inside a request that
                // has a session.
                DataTable dt = new TableHandler(System.Web.HttpContext.Current.Session["ConnStr"].ToString(), "Output", cmdQuery).Table;
				return dt;
			}
			/// <summary>
			/// Doubles each single quote so the value can sit inside a quoted SQL literal; "a'b"
			/// becomes "a''b". A null input gives null, which string interpolation renders as an
			/// empty string.
			/// </summary>
			private static string EscapeSql(string value)
			{
				return value?.Replace("'", "''");
			}
			
		#endregion

		#region SixHidden
			/// <summary>
			/// Lists who a document can be returned to: first the TYPE_CODE user, then
			/// OutParafTable signers in collection order, up to the current user. Requires a full
			/// load, because OutParafTable is used.
			/// </summary>
			public DataTable GetReturnUserList(int CurrentUserCode){
				DataTable dt = new DataTable();
				dt.Columns.Add("Name", typeof(string));
				dt.Columns.Add("Code", typeof(int));
				dt.Rows.Add("تايپ كننده", this.TYPE_CODE);//0
				foreach (Output_ParafTable item in OutParafTable.OutParafCollection)
				{
					// The current user and everyone after them are left out. Example: signers 5, 7
					// and 9 with current user 7 give rows TYPE_CODE and 5. If the current user is
					// not in the chain, every signer is listed.
					if (item.SignerCode == CurrentUserCode)
					{
						break;
					}
					dt.Rows.Add(item.SignerName, item.SignerCode);
				}
				return dt;
			}
			/// <summary>
			/// True when any Output row, this one included, has the same trimmed SHOM_SABT; the
			/// query runs inside trn, so uncommitted rows from that transaction count.
			/// </summary>
			public bool AlreadyExist(SqlConnection Conn, SqlTransaction trn)
			{
				var sql = $"SELECT COUNT(*) FROM  Output  WHERE ltrim(rtrim(SHOM_SABT)) = '{EscapeSql(this.SHOM_SABT)}'";
                int count = GlUtils.Cnv2Int(GlUtils.ExecuteScalar(sql, Conn, trn));
				if (count > 0)
					return true;
				else
					return false;

			}
			/// <summary>
			/// For each Input row returned for outpAtfi.shom_atfi, this method adds an
			/// Input_SharhErja note carrying this record's SHOM_SABT and SABT_DATE, and sets that
			/// input's vaz_nameh to 3. It also appends the same note to every Input_SharhErjaIn
			/// entry. SHOM_SABT, SABT_DATE and SABT_TIME should be set before calling.
			/// </summary>
			public void SetSharhErjaIn(Output_Atfi outpAtfi,SqlConnection Conn, SqlTransaction trn){
				//if output is answer of an inputs THEN new output record should be inserted into SharheErja
				foreach (DataRow row in Input.GetDataTable(outpAtfi.shom_atfi, Conn, trn).Rows)
				{

					// The note says that an outgoing letter with this SHOM_SABT and SABT_DATE was
					// issued in reply.
					string newSerialSharh = "  در جواب اين نامه ، نامه صادره اي با شماره " + this.SHOM_SABT + " وتاريخ " + this.SABT_DATE + "صادر گرديد ";
					var oSharh = new Input_SharhErja
					{
						SHOM_SABT = row["Shom_Sabt"].ToString(),
						USER_CODE = GlUtils.Cnv2Int(UserInfo.Code),
						USER_CODE2 = 0,
						TYPE = 7,//صادره پاسخ به واردهآخرين فرآيند نامه 
						dDate = this.SABT_DATE,
						TTIME = this.SABT_TIME,
						DSCR = newSerialSharh,
						Dakheli = Convert.ToBoolean(GlUtils.Cnv2Byte(row["Dakheli"])),
						SerialNo = 0,
					};
					oSharh.Insert(Conn, trn);

					//update input
					var sql = $"update input set vaz_nameh=3 where ltrim(rtrim(SHOM_sabt))='{EscapeSql(outpAtfi.shom_atfi)}'";
					 // The same update runs once per Input row; repeating it leaves vaz_nameh at
					 // 3.
					 GlUtils.ExecuteNonQuery(Conn, sql, trn);
					// newSerialSharh is rebuilt at the top of each outer pass, so the "(*)" prefix
					// and its line breaks are added once per pass and do not pile up.
					newSerialSharh = "(*)" + Environment.NewLine + newSerialSharh + Environment.NewLine;
					foreach (DataRow r in Input_SharhErjaIn.GetDataTable(outpAtfi.shom_atfi, Conn, trn).Rows){
						var oInputSharhErja = new Input_SharhErjaIn(r["SHOM_SABT"].ToString(), Conn, trn, GlUtils.Cnv2Int(r["Girande"]), GlUtils.Cnv2Int(r["SerialNo"]));
						oInputSharhErja.Sharh += newSerialSharh;
						oInputSharhErja.Update (Conn, trn);
					}
				}
			}
			/// <summary>
			/// Inserts one Output_SharhErja entry for this record's triple. The text is SharheErja,
			/// plus any changes against OldOutp, plus a substitute tag when one is active. The date
			/// and time come from the session and DateTimeUtil.
			/// </summary>
			public void SetSharhErja_Output(string SharheErja, string ErjaType, SqlConnection Conn, SqlTransaction trn, Output OldOutp){
				Output_SharhErja oSerialSharh = new();
				oSerialSharh.type_code = this.TYPE_CODE;
				oSerialSharh.type_date = this.TYPE_DATE;
				oSerialSharh.type_time = this.TYPE_TIME;
				if (OldOutp != null){
					// Only runs when OldOutp is given; an empty result from GetDocChanges adds
					// nothing.
					string strDcmntChanges = GlUtils.GetDocChanges(this, OldOutp);
					if (strDcmntChanges != String.Empty)
						SharheErja = SharheErja + strDcmntChanges;
				}
				// With a substitute in the session, the full name of the session's j_Karbar is
				// appended in parentheses, followed by a newline.
				if (UserSession.Karbar_Janeshinkonande == null)
					oSerialSharh.sharherja = SharheErja;
				else
					oSerialSharh.sharherja = SharheErja + " ( توسط  جانشین : " + ((j_Karbar)UserSession.Karbar).Full_Name + ")" + Environment.NewLine;
				oSerialSharh.noErja = ErjaType;
				oSerialSharh.user_code1 = GlUtils.Cnv2Int(UserInfo.Code);
				oSerialSharh.timeErja = DateTimeUtil.GetTime();
				oSerialSharh.dateErja = UserSession.FCurrentDate;
				oSerialSharh.Insert(this, Conn, trn);
			}
			/// <summary>
			/// Restarts signing: MailRead, EMZA and SABT are cleared on this object only, and
			/// Update must run to persist them. StartPoint 0 sets ESLAHI and leaves OutParafTable
			/// alone. Any other value clears ESLAHI and resets the paraf rows from
			/// StartPointSignerCode onward.
			/// </summary>
			public void ResetSignCycle(int StartPoint,int StartPointSignerCode, SqlConnection Conn, SqlTransaction trn){
				this.MailRead = false;
				this.EMZA = 0;
				this.SABT = false;
				if (StartPoint == 0)//eslahi
					this.ESLAHI = true;
				else{
					this.ESLAHI =false;
					// Example: serials 1, 2 and 3 with the start signer at serial 2 reset rows 2
					// and 3 to unsigned, and row 1 keeps its sign.
					var eslParaf = this.OutParafTable.GetMyParafObj(StartPointSignerCode);
					foreach (Output_ParafTable item in this.OutParafTable.OutParafCollection)
						if (item.SerialNo >= eslParaf.SerialNo)
							this.OutParafTable.Update(item.SignerCode, false, this, Conn, trn);
				}
			}
			/// <summary>
			/// Clears MailRead and EMZA on this object and marks the EMZA_CODE signer's
			/// OutParafTable row unsigned; the Output fields are only persisted by Update.
			/// </summary>
			public void ResetMainSigner(SqlConnection Conn, SqlTransaction trn) {
				this.MailRead = false;
				this.EMZA = 0;
				OutParafTable.Update(this.EMZA_CODE, false, this, Conn, trn);
			}
			/// <summary>
			/// While the document is unregistered, not ESLAHI and TAMAM is 1, its position is the
			/// first unsigned signer in OutParafTable. In every other case it is the TYPE_CODE
			/// user, labelled by ESLAHI, with code -1.
			/// </summary>
			public void SetOutDocPosition (SqlConnection Conn, SqlTransaction trn) {
			if (!this.SABT && !this.ESLAHI && this.TAMAM == 1)
			{
				foreach (Output_ParafTable parafRow in this.OutParafTable.OutParafCollection)
				{
					// The first row with Sign false wins. If every row is signed, both position
					// fields keep their previous values.
					if (!parafRow.Sign)
					{
						this.CurrentOutDocPositionName = " کارتابل صادره - " + parafRow.SignerName;
						this.CurrentOutDocPositionCode = parafRow.SignerCode;
						break;
					}
				}
			}
			else
			{
				// Reached when SABT is true, ESLAHI is true or TAMAM is not 1; ESLAHI picks the
				// correction label, and anything else gets the unfinished label.
				this.CurrentOutDocPositionName = new j_Karbar(this.TYPE_CODE,Conn, trn).Full_Name;
				this.CurrentOutDocPositionName = this.ESLAHI ? " کارتابل اصلاحی - " + this.CurrentOutDocPositionName : " کارتابل ناتمام - " + this.CurrentOutDocPositionName;
				this.CurrentOutDocPositionCode = -1;
			}
		}
			/// <summary>
			/// A database-only counterpart of SetOutDocPosition that does not look at SABT; it
			/// reads through UserSession.ConnStr. Any exception is swallowed and the name stays
			/// empty.
			/// </summary>
			public static string GetCurrentPositionNameFromDB(int TypeCode, string TypeDate, string TypeTime, string Eslahi, string Tamam){
				string CurrentPositionName = String.Empty;
				try {
					if (Eslahi.Trim() != "1" && Tamam.Trim() == "1") {
						// Sorting by SerialNo makes ExecuteScalar return the lowest-serial
						// unsigned signer. If none is unsigned, the scalar is null, the int cast
						// throws, and the method returns an empty string.
						string getIdQuery = $"SELECT SignerCode from ParafTable WHERE  type_code ={TypeCode.ToString()}  AND type_date='{EscapeSql(TypeDate.Trim())}' AND  type_time='{EscapeSql(TypeTime.Trim())}'  AND Sign = '0' order by SerialNo";
						CurrentPositionName = new j_Karbar((int)GlUtils.ExecuteScalar(getIdQuery, UserSession.ConnStr), UserSession.ConnStr).Full_Name;
					}
					else
						CurrentPositionName = new j_Karbar(TypeCode, UserSession.ConnStr).Full_Name;
				}
				catch (Exception){
				}
				return CurrentPositionName;
			}
			/// <summary>
			/// Writes MailRead for this record's triple in the database only; the MailRead field on
			/// this object is left as it was, and no transaction is attached.
			/// </summary>
			public void SetVisited(bool Visited, SqlConnection Conn){
				string cmdQuery = $"UPDATE Output SET MailRead = {(Visited ? "1" : "0")}  WHERE  type_code =@type_code  AND type_date=@type_date AND  type_time=@type_time ";
                using (SqlCommand DbCommand = new SqlCommand(cmdQuery, Conn))
                {
                    DbCommand.Parameters.Add("@type_code", SqlDbType.Int).Value = this.TYPE_CODE;
                    DbCommand.Parameters.Add("@type_date", SqlDbType.VarChar).Value = this.TYPE_DATE;
                    DbCommand.Parameters.Add("@type_time", SqlDbType.VarChar).Value = this.TYPE_TIME;
                    DbCommand.ExecuteNonQuery();
                }
			}
		#endregion
		
		/// <summary>
		/// Writes all thirty columns from the current field values, logs through RegLog, and then
		/// always inserts OutMatn on the same transaction.
		/// </summary>
		public void Insert(SqlConnection Conn, SqlTransaction trn,bool WithMatn = false)
		{
			var cmdQuery = "INSERT INTO Output (SHOM_SABT, SABT_DATE, TYPE_CODE ,TYPE_TIME, TYPE_DATE, EMZA_CODE, EMZA_TIME, EMZA_DATE, EMZA, SABT_CODE, SABT_TIME, SABT, VAZ_NAMEH, SendStatus, NOE_NAME, MOZOU, KholaseMokatebe, KALEMAT, nomok, nosend, SHARH_PAY, CLASS_COD, ESLAHI, TAMAM, MailRead, CHANGE, FORMNO, Text_Shape, ResponseFlag, EslahCode) " +
				"VALUES (@SHOM_SABT, @SABT_DATE, @TYPE_CODE, @TYPE_TIME, @TYPE_DATE, @EMZA_CODE, @EMZA_TIME, @EMZA_DATE, @EMZA, @SABT_CODE, @SABT_TIME, @SABT, @VAZ_NAMEH, @SendStatus, @NOE_NAME, @MOZOU, @KholaseMokatebe, @KALEMAT, @nomok, @nosend, @SHARH_PAY, @CLASS_COD, @ESLAHI, @TAMAM, @MailRead, @CHANGE, @FORMNO, @Text_Shape, @ResponseFlag, @EslahCode)";
			using (SqlCommand DbCommand = new SqlCommand(cmdQuery, Conn, trn))
			{
				DbCommand.Parameters.Add(new SqlParameter("@SHOM_SABT", this.SHOM_SABT));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_DATE", this.SABT_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_CODE", this.TYPE_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_TIME", this.TYPE_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_DATE", this.TYPE_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_CODE", this.EMZA_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_TIME", this.EMZA_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_DATE", this.EMZA_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA", this.EMZA));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_CODE", this.SABT_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_TIME", this.SABT_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@SABT", this.SABT));
				DbCommand.Parameters.Add(new SqlParameter("@VAZ_NAMEH", this.VAZ_NAMEH));
				DbCommand.Parameters.Add(new SqlParameter("@SendStatus", this.SendStatus));
				// Priority is sent as NOE_NAME, matching the column GetData reads into
				// nOE_NAMEField.
				DbCommand.Parameters.Add(new SqlParameter("@NOE_NAME", this.Priority));
				DbCommand.Parameters.Add(new SqlParameter("@MOZOU", this.MOZOU));
				DbCommand.Parameters.Add(new SqlParameter("@KholaseMokatebe", this.KholaseMokatebe));
				DbCommand.Parameters.Add(new SqlParameter("@KALEMAT", this.KALEMAT));
				DbCommand.Parameters.Add(new SqlParameter("@nomok", this.nomok));
				DbCommand.Parameters.Add(new SqlParameter("@nosend", this.nosend));
				DbCommand.Parameters.Add(new SqlParameter("@SHARH_PAY", this.SHARH_PAY));
				DbCommand.Parameters.Add(new SqlParameter("@CLASS_COD", this.CLASS_COD));
				DbCommand.Parameters.Add(new SqlParameter("@ESLAHI", this.ESLAHI));
				DbCommand.Parameters.Add(new SqlParameter("@TAMAM", this.TAMAM));
				DbCommand.Parameters.Add(new SqlParameter("@MailRead", this.MailRead));
				DbCommand.Parameters.Add(new SqlParameter("@CHANGE", this.CHANGE));
				DbCommand.Parameters.Add(new SqlParameter("@FORMNO", this.FORMNO));
				DbCommand.Parameters.Add(new SqlParameter("@Text_Shape", this.Text_Shape));
				DbCommand.Parameters.Add(new SqlParameter("@ResponseFlag", this.ResponseFlag));
				DbCommand.Parameters.Add(new SqlParameter("@EslahCode", this.EslahCode));
				DbCommand.ExecuteNonQuery();
				GlUtils.RegLog(" Insert ", " Output.cs", String.Empty, this.SHOM_SABT, this.TYPE_CODE.ToString(), this.TYPE_DATE,this.TYPE_TIME);
				// Depends on OutMatn carrying this record's SHOM_SABT and TYPE_* values, which the
				// setters copy into it.
				this.OutMatn.Insert(Conn,trn);
			}
		}
		/// <summary>
		/// Rewrites every column of the row found by the TYPE_* triple. UpdateParafTable pushes the
		/// SHOM_SABT into OutParafTable, which then must be loaded. OutMatn is rewritten only for
		/// eMatnType.Doc.
		/// </summary>
		public void Update(SqlConnection Conn, SqlTransaction trn ,bool UpdateParafTable = false)
		{
			// The row is found by the triple, not by SHOM_SABT, so this is how a record's
			// SHOM_SABT can be changed.
			var cmdQuery = "UPDATE  Output SET SHOM_SABT=@SHOM_SABT, SABT_DATE=@SABT_DATE, EMZA_CODE=@EMZA_CODE, EMZA_TIME=@EMZA_TIME, EMZA_DATE=@EMZA_DATE, EMZA=@EMZA, SABT_CODE=@SABT_CODE, SABT_TIME=@SABT_TIME, SABT=@SABT, VAZ_NAMEH=@VAZ_NAMEH, SendStatus=@SendStatus, NOE_NAME=@NOE_NAME, MOZOU=@MOZOU, KholaseMokatebe=@KholaseMokatebe, KALEMAT=@KALEMAT, nomok=@nomok, nosend=@nosend, SHARH_PAY=@SHARH_PAY, CLASS_COD=@CLASS_COD, ESLAHI=@ESLAHI, TAMAM=@TAMAM, MailRead=@MailRead, CHANGE=@CHANGE, FORMNO=@FORMNO, Text_Shape=@Text_Shape, ResponseFlag=@ResponseFlag, EslahCode=@EslahCode WHERE " +
								"TYPE_CODE=@TYPE_CODE AND TYPE_DATE=@TYPE_DATE AND TYPE_TIME=@TYPE_TIME";
			using (SqlCommand DbCommand = new SqlCommand(cmdQuery, Conn, trn))
			{
				DbCommand.Parameters.Add(new SqlParameter("@SHOM_SABT", this.SHOM_SABT));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_DATE", this.SABT_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_CODE", this.TYPE_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_TIME", this.TYPE_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@TYPE_DATE", this.TYPE_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_CODE", this.EMZA_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_TIME", this.EMZA_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA_DATE", this.EMZA_DATE));
				DbCommand.Parameters.Add(new SqlParameter("@EMZA", this.EMZA));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_CODE", this.SABT_CODE));
				DbCommand.Parameters.Add(new SqlParameter("@SABT_TIME", this.SABT_TIME));
				DbCommand.Parameters.Add(new SqlParameter("@SABT", this.SABT));
				DbCommand.Parameters.Add(new SqlParameter("@VAZ_NAMEH", this.VAZ_NAMEH));
				DbCommand.Parameters.Add(new SqlParameter("@SendStatus", this.SendStatus));
				DbCommand.Parameters.Add(new SqlParameter("@NOE_NAME", this.Priority));
				DbCommand.Parameters.Add(new SqlParameter("@MOZOU", this.MOZOU));
				DbCommand.Parameters.Add(new SqlParameter("@KholaseMokatebe", this.KholaseMokatebe));
				DbCommand.Parameters.Add(new SqlParameter("@KALEMAT", this.KALEMAT));
				DbCommand.Parameters.Add(new SqlParameter("@nomok", this.nomok));
				DbCommand.Parameters.Add(new SqlParameter("@nosend", this.nosend));
				DbCommand.Parameters.Add(new SqlParameter("@SHARH_PAY", this.SHARH_PAY));
				DbCommand.Parameters.Add(new SqlParameter("@CLASS_COD", this.CLASS_COD));
				DbCommand.Parameters.Add(new SqlParameter("@ESLAHI", this.ESLAHI));
				DbCommand.Parameters.Add(new SqlParameter("@TAMAM", this.TAMAM));
				DbCommand.Parameters.Add(new SqlParameter("@MailRead", this.MailRead));
				DbCommand.Parameters.Add(new SqlParameter("@CHANGE", this.CHANGE));
				DbCommand.Parameters.Add(new SqlParameter("@FORMNO", this.FORMNO));
				DbCommand.Parameters.Add(new SqlParameter("@Text_Shape", this.Text_Shape));
				DbCommand.Parameters.Add(new SqlParameter("@ResponseFlag", this.ResponseFlag));
				DbCommand.Parameters.Add(new SqlParameter("@EslahCode", this.EslahCode));
				DbCommand.ExecuteNonQuery();
				GlUtils.RegLog(" Update ", " Output.cs", String.Empty, this.SHOM_SABT, this.TYPE_CODE.ToString(), this.TYPE_DATE, this.TYPE_TIME);
				if(UpdateParafTable)
					this.OutParafTable.UpdateShomSabt(this.SHOM_SABT, this, Conn, trn);
				if (this.Text_Shape == eMatnType.Doc)
					this.OutMatn.Update(this, Conn, trn);
			}
		}
		/// <summary>
		/// Calls the deletion procedure keyed by SHOM_SABT, with a 15-second timeout, inside trn.
		/// </summary>
		public void DeleteAllDependecies(SqlConnection Conn, SqlTransaction trn)
		{


			// Skips the call when SHOM_SABT is empty or "0", so a record with no number assigned
			// deletes nothing here.
			if (this.SHOM_SABT != String.Empty && this.SHOM_SABT != "0"){
				using (SqlCommand DbCommand = new SqlCommand("POASP_DabirAdi_DeleteAll", Conn))
				{
					DbCommand.Transaction = trn;
					DbCommand.CommandType = CommandType.StoredProcedure;
					DbCommand.CommandTimeout = 15;
					DbCommand.Parameters.Add("@ShomareSabteSadere", SqlDbType.NVarChar).Value = this.SHOM_SABT;
					DbCommand.ExecuteNonQuery();
					GlUtils.RegLog(" DeleteAllDependecies ", " Output.cs", String.Empty, this.SHOM_SABT, this.TYPE_CODE.ToString(), this.TYPE_DATE, this.TYPE_TIME);
				}
			}
		}
		/// <summary>
		/// Calls the deletion procedure keyed by the TYPE_* triple rather than SHOM_SABT, with a
		/// 15-second timeout, inside trn.
		/// </summary>
		public void DeleteAll(SqlConnection Conn, SqlTransaction trn)
		{
			using (SqlCommand DbCommand = new SqlCommand("POASP_CreateLetter_DeleteAll", Conn))
			{
				DbCommand.Transaction = trn;
				DbCommand.CommandType = CommandType.StoredProcedure;
				DbCommand.CommandTimeout = 15;
				DbCommand.Parameters.Add("@type_code", SqlDbType.Int).Value = this.TYPE_CODE;
				DbCommand.Parameters.Add("@type_date", SqlDbType.VarChar).Value = this.TYPE_DATE;
				DbCommand.Parameters.Add("@type_time", SqlDbType.VarChar).Value = this.TYPE_TIME;
				DbCommand.ExecuteNonQuery();
				GlUtils.RegLog(" DeleteAll ", " Output.cs", String.Empty, this.SHOM_SABT, this.TYPE_CODE.ToString(), this.TYPE_DATE, this.TYPE_TIME);
			}
		}
		/// <summary>
		/// First deletes this record's FileOutputAttach rows, then calls the deletion procedure
		/// keyed by the same triple; both run in trn, so a rollback restores both.
		/// </summary>
		public void DeleteAll_SabteGardeshi(SqlConnection Conn, SqlTransaction trn)
		{
			string FilecmdStr = "delete FROM FileOutputAttach WHERE Type_Code=@type_code AND Type_Date=@type_date AND Type_Time = @type_time ";
			using (SqlCommand FileCommand = new SqlCommand(FilecmdStr, Conn, trn))
			{
				FileCommand.Parameters.Add("@type_code", SqlDbType.Int).Value = this.TYPE_CODE;
				FileCommand.Parameters.Add("@type_date", SqlDbType.VarChar).Value = this.TYPE_DATE;
				FileCommand.Parameters.Add("@type_time", SqlDbType.VarChar).Value = this.TYPE_TIME;
				FileCommand.ExecuteNonQuery();
			}
			// The command is disposed in the finally block, so it is released even when
			// ExecuteNonQuery throws.
			SqlCommand DbCommand = new SqlCommand("POASP_SabteSadere_DeleteAll", Conn);
			try{
				DbCommand.Transaction = trn;
				DbCommand.CommandType = CommandType.StoredProcedure;
				DbCommand.CommandTimeout = 15;
				DbCommand.Parameters.Add("@type_code", SqlDbType.Int).Value = this.TYPE_CODE;
				DbCommand.Parameters.Add("@type_date", SqlDbType.VarChar).Value = this.TYPE_DATE;
				DbCommand.Parameters.Add("@type_time", SqlDbType.VarChar).Value = this.TYPE_TIME;
				DbCommand.ExecuteNonQuery();
				GlUtils.RegLog(" DeleteAll_SabteGardeshi ", " Output.cs", String.Empty, this.SHOM_SABT, this.TYPE_CODE.ToString(), this.TYPE_DATE, this.TYPE_TIME);
			}
			finally{
				if (DbCommand != null)
					DbCommand.Dispose();
			}
		}

	}
}
