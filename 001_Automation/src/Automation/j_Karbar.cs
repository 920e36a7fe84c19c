/*
 * Maps one row of the j_Karbar table to an object and back. A row is loaded by code or by name and
 * password, written with Insert or Update, and deleted only when twelve other tables hold no
 * reference to its code. Static helpers return DataTables or single values from the same table.
 * The Password property holds plain text: it goes through Cryptographer.Encrypt with a fixed key
 * on every write and query, and through Decrypt on read. SaveUserInfo copies a loaded user into
 * UserInfo and the web session and creates a per-login temp folder, which
 * CreateEmzaImageInTmpFolder later writes into. Most helpers open their own connection from
 * UserSession.ConnStr, while the overloads that take a SqlConnection and SqlTransaction let
 * callers share an open connection or transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    #region j_Karbar
    /// <summary>
    /// Marked Serializable, and EmzaImg carries an XML attribute, so instances can go through both
    /// binary and XML serialization; every public property pairs with a private backing field.
    /// </summary>
    [Serializable]
    public class j_Karbar
    {
        #region Columns

        /// <summary>
        /// Primary key of j_Karbar; the parameterless constructor sets it to the current maximum
        /// plus one, and Update and Delete locate the row by it.
        /// </summary>
        private int codeField;
        private string vahedField;
        private string nameField;
        private string full_NameField;
        private string dakheli_NameField;
        private string passwordField;
        private string emzaField;
        private string zirEmzaField;
        private string unit_CodeField;
        /// <summary>
        /// Byte read through GlUtils.Cnv2Byte; the blank constructor sets it to 1.
        /// </summary>
        private byte acc_rightField;
        /// <summary>
        /// IsFinalSigner reads this column straight from the database and returns true only when it
        /// contains an uppercase "V".
        /// </summary>
        private string limitAccessField;
        /// <summary>
        /// Stays null unless GetData finds a non-null column of at least 10 bytes; Insert and
        /// Update replace a null with an empty array before writing.
        /// </summary>
        private byte[] emzaImgField;
        /// <summary>
        /// Kept as the string form of whatever the column returns; no date parsing happens here.
        /// </summary>
        private string datestartField;
        private string addressField;
        private string telField;
        private string emailField;
        /// <summary>
        /// Code of another user, 0 by default; GetAll_Janeshinkonande lists the users whose value
        /// equals the current user's code.
        /// </summary>
        private int replacementCodeField;
        private string reportFormatField;
        private byte sexField;
        /// <summary>
        /// The queries in this class treat Status = 0 as active and Status = 1 as inactive, so the
        /// default false corresponds to active.
        /// </summary>
        private bool statusField;
        /// <summary>
        /// Not read from or written to the database by any method in this class.
        /// </summary>
        private string userSoundPathField;
        private bool isDefaultUserCodeField;
        /// <summary>
        /// GetData reads it and Insert writes it, but the UPDATE statement has no UserTheme column,
        /// so changing it on an existing row is not persisted through Update.
        /// </summary>
        private string userThemeField;

        public int Code
        {
            get
            {
                return this.codeField;
            }
            set
            {
                this.codeField = value;
            }
        }

        public string Vahed
        {
            get
            {
                return this.vahedField;
            }
            set
            {
                this.vahedField = value;
            }
        }

        public string Name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        public string Full_Name
        {
            get
            {
                return this.full_NameField;
            }
            set
            {
                this.full_NameField = value;
            }
        }

        public string Dakheli_Name
        {
            get
            {
                return this.dakheli_NameField;
            }
            set
            {
                this.dakheli_NameField = value;
            }
        }

        /// <summary>
        /// Holds the decrypted value; the column stores the output of Cryptographer.Encrypt,
        /// applied in Insert and Update.
        /// </summary>
        public string Password
        {
            get
            {
                return this.passwordField;
            }
            set
            {
                this.passwordField = value;
            }
        }

        /// <summary>
        /// Uses the same 10-byte threshold as GetData, so a 9-byte array or the empty array that
        /// Insert and Update put in place of null both give false.
        /// </summary>
        public bool HaveEmzaImage
        {
            get
            {
                if ((this.EmzaImg != null) && (this.EmzaImg.Length >= 10))
                    return true;
                else
                    return false;
            }
        }

        public string EmzaTitle
        {
            get
            {
                return this.emzaField;
            }
            set
            {
                this.emzaField = value;
            }
        }

        public string ZirEmza
        {
            get
            {
                return this.zirEmzaField;
            }
            set
            {
                this.zirEmzaField = value;
            }
        }

        public string Unit_Code
        {
            get
            {
                return this.unit_CodeField;
            }
            set
            {
                this.unit_CodeField = value;
            }
        }

        public byte Acc_right
        {
            get
            {
                return this.acc_rightField;
            }
            set
            {
                this.acc_rightField = value;
            }
        }

        public string LimitAccess
        {
            get
            {
                return this.limitAccessField;
            }
            set
            {
                this.limitAccessField = value;
            }
        }

        /// <summary>
        /// Makes XmlSerializer write the image bytes as a base64 text element instead of failing on
        /// a raw byte array.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(DataType = "base64Binary")]
        public byte[] EmzaImg
        {
            get
            {
                return this.emzaImgField;
            }
            set
            {
                this.emzaImgField = value;
            }
        }

        public string datestart
        {
            get
            {
                return this.datestartField;
            }
            set
            {
                this.datestartField = value;
            }
        }

        public string Address
        {
            get
            {
                return this.addressField;
            }
            set
            {
                this.addressField = value;
            }
        }

        public string Tel
        {
            get
            {
                return this.telField;
            }
            set
            {
                this.telField = value;
            }
        }

        public string Email
        {
            get
            {
                return this.emailField;
            }
            set
            {
                this.emailField = value;
            }
        }

        public int ReplacementCode
        {
            get
            {
                return this.replacementCodeField;
            }
            set
            {
                this.replacementCodeField = value;
            }
        }

        public string ReportFormat
        {
            get
            {
                return this.reportFormatField;
            }
            set
            {
                this.reportFormatField = value;
            }
        }

        public byte Sex
        {
            get
            {
                return this.sexField;
            }
            set
            {
                this.sexField = value;
            }
        }

        public bool Status
        {
            get
            {
                return this.statusField;
            }
            set
            {
                this.statusField = value;
            }
        }

        public string UserSoundPath
        {
            get
            {
                return userSoundPathField;
            }
            set
            {
                userSoundPathField = value;
            }
        }

        public bool IsDefaultUserCode
        {
            get
            {
                return isDefaultUserCodeField;
            }
            set
            {
                isDefaultUserCodeField = value;
            }
        }

        public string UserTheme
        {
            get
            {
                return userThemeField;  
            }
            set
            {
                userThemeField = value;
            }
        }

        /// <summary>
        /// Builds a blank user for insertion, so GetMaxCode queries the database at construction
        /// time and UserSession.ConnStr must already be valid. If the highest code is 41, Code
        /// becomes 42; on an empty table MAX returns NULL and Code becomes 1. Two objects built
        /// before either is inserted receive the same code.
        /// </summary>
        public j_Karbar()
        {
            codeField = GetMaxCode() + 1;
            emzaField = string.Empty;
            zirEmzaField = string.Empty;
            full_NameField = string.Empty;
            dakheli_NameField = string.Empty;
            nameField = string.Empty;
            // Assigned in plain text; it is encrypted only when Insert or Update writes it.
            passwordField = "1234";
            unit_CodeField = string.Empty;
            addressField = string.Empty;
            emailField = string.Empty;
            telField = string.Empty;
            vahedField = "0";
            this.Acc_right = 1; //access is available for every body by default
            this.ReplacementCode = 0;
            // Copied into Session["ReportFormat"] by SaveUserInfo.
            this.ReportFormat = "DOC";
            userSoundPathField = string.Empty;
            isDefaultUserCodeField = false;
            statusField = false;
            userThemeField = string.Empty;
        }

        #endregion

        #region Save User Info

        /// <summary>
        /// Publishes a loaded user as the signed-in user by copying its fields into the static
        /// UserInfo and into Session. GlVariables.SetGlobalVariables runs first so that
        /// GlVariables.ServerTmpPath is available when the temp paths are built at the end. It
        /// needs a live HttpContext and must run before CreateEmzaImageInTmpFolder, which relies on
        /// UserInfo.TmpDirectory.
        /// </summary>
        public void SaveUserInfo()
        {
            GlVariables.SetGlobalVariables();
            System.Web.HttpContext.Current.Session["Password"] = this.Password;
            UserInfo.Password = this.Password;

            UserInfo.Code = this.Code;
            UserInfo.ReplacementCode = this.ReplacementCode;
            // When UserSession.Karbar_Janeshinkonande is set, the existing UserInfo.UniqueCode is
            // kept, so the temp paths below reuse that earlier value instead of getting a new one.
            if (UserSession.Karbar_Janeshinkonande == null)
            {
                // For user code 7 this yields "7-" followed by a new GUID, which keeps concurrent
                // logins of the same user in separate folders.
                UserInfo.UniqueCode = UserInfo.Code.ToString() + "-" + Guid.NewGuid().ToString();
            }
            System.Web.HttpContext.Current.Session["MainsCodeUser"] = this.Code.ToString().Trim();
            UserInfo.Name = this.Name;
            UserInfo.FullName = this.Full_Name;
            UserInfo.DakheliName = this.Dakheli_Name;
            System.Web.HttpContext.Current.Session["sUnit_code"] = this.Unit_Code;
            UserInfo.UnitCode = this.Unit_Code;
            UserInfo.AccessLimit = this.LimitAccess;
            UserInfo.EmzaTitle1 = this.EmzaTitle;
            System.Web.HttpContext.Current.Session["sZirEmza"] = this.ZirEmza;
            UserInfo.EmzaTitle2 = this.ZirEmza;
            System.Web.HttpContext.Current.Session["ReportFormat"] = this.ReportFormat;
            System.Web.HttpContext.Current.Session["PageTransferMsg"] = null;
            System.Web.HttpContext.Current.Session["Status"] = this.Status;
            // Plain concatenation, so ServerTmpPath must end with a backslash; for code 7 the
            // result is ServerTmpPath + "7\7-<guid>\".
            UserInfo.TmpDirectory = GlVariables.ServerTmpPath +UserInfo.Code.ToString() + @"\" + UserInfo.UniqueCode + @"\";
            // The same folder seen through the web server under /Filemine/, built with forward
            // slashes and an http scheme.
            UserInfo.TmpDirectory_HttpPath = "http://" + UserSession.WebServerAdd + "/Filemine/" + UserInfo.Code.ToString() + "/" +  UserInfo.UniqueCode + "/";
            UserInfo.TmpDirectory_VirtualPath = "Filemine\\" + UserInfo.Code.ToString() + @"\" + UserInfo.UniqueCode + @"\";
            // Directory.CreateDirectory also creates the missing code-level parent folder, so a
            // user's first login needs no extra step.
            if (!System.IO.Directory.Exists(UserInfo.TmpDirectory)) System.IO.Directory.CreateDirectory(UserInfo.TmpDirectory);
        }

        #endregion

        #region Constracture
        /// <summary>
        /// Loads one user on a connection the caller has already opened. Pass trn when that
        /// connection has a pending transaction, because SqlCommand refuses to execute on such a
        /// connection without it.
        /// </summary>
        public j_Karbar(int Code, SqlConnection conn, SqlTransaction trn = null)
        {
            // Code is an int, so the formatted text is digits only, with an optional minus sign.
            string strSQL = string.Format("select * from j_Karbar where Code = {0}", Code.ToString());
            this.GetData(strSQL, conn, trn);
        }

        /// <summary>
        /// Login lookup. The name is normalised with GlUtils.StandardizeFarsiCharacters, and the
        /// password is trimmed and encrypted, then both are compared against trimmed columns. A
        /// match requires Encrypt to reproduce the exact stored ciphertext. When no row matches,
        /// GetData throws instead of returning an empty user.
        /// </summary>
        public j_Karbar(string UserName, string UserPass, SqlConnection conn, SqlTransaction trn = null)
        {
            string strSQL = "select * from j_Karbar where ltrim(rtrim(Name)) =@Name AND ltrim(rtrim(Password)) =@Password";
            // Calling ToString on a null UserName throws NullReferenceException before any query
            // runs.
            this.GetData(strSQL, conn, trn,
                new SqlParameter("@Name", (object)GlUtils.StandardizeFarsiCharacters(UserName.ToString()) ?? string.Empty),
                new SqlParameter("@Password", (object)Cryptographer.Encrypt(UserPass.Trim(), "315") ?? string.Empty));
        }

        /// <summary>
        /// Opens and closes its own connection from UserSession.ConnStr; no transaction is
        /// involved.
        /// </summary>
        public j_Karbar(int Code)
        {
            string strSQL = string.Format("select * from j_Karbar where Code = {0}", Code.ToString());
            using (SqlConnection cnn = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                cnn.Open();
                this.GetData(strSQL, cnn);
            }
        }

        /// <summary>
        /// Same as the previous constructor, but with an explicit connection string so another
        /// database can be read.
        /// </summary>
        public j_Karbar(int Code, string ConnStr)
        {
            string strSQL = string.Format("select * from j_Karbar where Code = {0}", Code.ToString());
            using (SqlConnection cnn = new SqlConnection(ConnStr))
            {
                cnn.Open();
                this.GetData(strSQL, cnn);
            }
        }

        #endregion

        #region Private Function

        /// <summary>
        /// Fills every persisted field from the first row of the query. With no matching row, Read
        /// returns false and the first column access throws InvalidOperationException, so every
        /// loading constructor fails for an unknown code or a bad login. Columns are read by name,
        /// so the query must return all of them, as select * does.
        /// </summary>
        private void GetData(string commandText, SqlConnection conn, SqlTransaction trn = null, params SqlParameter[] parameters)
        {
            using (SqlCommand cmd = new SqlCommand(commandText, conn))
            {
                if (trn != null)
                    cmd.Transaction = trn;
                // When no parameters are passed, the params array is empty rather than null, and
                // AddRange adds nothing.
                if (parameters != null)
                    cmd.Parameters.AddRange(parameters);
                using (SqlDataReader myReader = cmd.ExecuteReader(CommandBehavior.SingleRow))
                {
                    myReader.Read();
                    this.codeField = GlUtils.Cnv2Int(myReader["Code"]);
                    this.vahedField = myReader["vahed"].ToString();
                    this.nameField = myReader["name"].ToString();
                    this.full_NameField = myReader["full_Name"].ToString();
                    this.dakheli_NameField = myReader["dakheli_Name"].ToString();
                    // Reverses the encryption applied by Insert and Update, leaving the object
                    // with the plain-text password.
                    this.passwordField = Cryptographer.Decrypt(myReader["password"].ToString(), "315");
                    this.emzaField = myReader["emza"].ToString();
                    this.zirEmzaField = myReader["zirEmza"].ToString();
                    this.unit_CodeField = myReader["unit_Code"].ToString();
                    this.acc_rightField = GlUtils.Cnv2Byte(myReader["acc_right"]);
                    this.limitAccessField = myReader["limitAccess"].ToString();
                    // A NULL column, or a short value such as the one DeleteEmzaImg writes, leaves
                    // emzaImgField unchanged, which is null for an object built by these
                    // constructors.
                    if ((myReader["emzaImg"] != System.DBNull.Value) && ((byte[])myReader["emzaImg"]).Length >= 10)
                    {
                        emzaImgField = (byte[])myReader["emzaImg"];
                    } 
                    this.datestartField = myReader["datestart"].ToString();
                    this.addressField = myReader["address"].ToString();
                    this.telField = myReader["tel"].ToString();
                    this.emailField = myReader["email"].ToString();
                    this.replacementCodeField = GlUtils.Cnv2Int(myReader["replacementCode"]);
                    this.reportFormatField = myReader["reportFormat"].ToString();
                    this.sexField = GlUtils.Cnv2Byte(myReader["sex"]);
                    // Convert.ToBoolean throws InvalidCastException on DBNull, so a NULL status or
                    // isDefaultUserCode column makes the load fail.
                    this.statusField = System.Convert.ToBoolean(myReader["status"]);
                    this.isDefaultUserCodeField = System.Convert.ToBoolean(myReader["isDefaultUserCode"]);
                    this.userThemeField = myReader["userTheme"].ToString();
                }
            }
        }

        /// <summary>
        /// MAX returns NULL on an empty table, which arrives as DBNull and gives 0. Otherwise the
        /// value is unboxed directly to int, so the Code column must be an int.
        /// </summary>
        public static int GetMaxCode()
        {
            int intTem = 0;
            object objTem = GlUtils.ExecuteScalar("SELECT MAX(Code) FROM  j_karbar ", UserSession.ConnStr.ToString());
            if (objTem != System.DBNull.Value)
                intTem = (int)objTem;
            return intTem;
        }

        /// <summary>
        /// Reads the ReplacementCode of the user in UserInfo.Code; a NULL value gives 0.
        /// </summary>
        public static int GeMyReplacementUserCode()
        {
            int intTem = 0;
            object objTem = GlUtils.ExecuteScalar(string.Format("SELECT ReplacementCode FROM  j_karbar WHERE Code = {0} ",UserInfo.Code.ToString()), UserSession.ConnStr.ToString());
            if (objTem != System.DBNull.Value)
                intTem = (int)objTem;
            return intTem;
        }

        /// <summary>
        /// Lists users whose ReplacementCode equals the current user's code, ordered by name, then
        /// inserts the current user at index 0 with a fixed label. For example, with current code 7
        /// and users 12 and 15 pointing at 7, the rows are 7 first, then 12 and 15 in name order.
        /// </summary>
        public static DataTable GetAll_Janeshinkonande()
        {
            DataTable dt = new DataTable();
            string strSQL = string.Format("select FULL_NAME, Code from j_karbar WHERE ReplacementCode= {0} order by FULL_NAME" , UserInfo.Code.ToString());
            using (SqlConnection cnn = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                cnn.Open(); 
                using (SqlCommand cmd = new SqlCommand(strSQL, cnn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader()) { dt.Load(reader); }
                }
            }
            DataRow dr = dt.NewRow();
            dr["Code"] = GlUtils.Cnv2Int(UserInfo.Code);
            dr["FULL_NAME"] = "خودم";
            dt.Rows.InsertAt(dr,0);
            return dt;
        }


        /// <summary>
        /// Returns an empty string when the code has no row or a NULL Full_Name; the SqlConnection
        /// overload below behaves the same way.
        /// </summary>
        public static string GetUserFulName(int UserCode, string ConnStr)
        {
            string strTem = string.Empty;
            object objTem = GlUtils.ExecuteScalar(string.Format("SELECT Full_Name  FROM  j_karbar WHERE Code = {0}", UserCode.ToString()), ConnStr); // int as string
            if (objTem != null && objTem != System.DBNull.Value)
                strTem = objTem.ToString();
            return strTem;
        }

        /// <summary>
        /// Ordinal, case-sensitive check: "AV" gives true, "av" gives false, and a missing user or
        /// a NULL LimitAccess gives false. This overload runs on the caller's connection.
        /// </summary>
        public static bool IsFinalSigner(int UserCode, SqlConnection Conn)
        {
            string strTem = string.Empty;
            object objTem = GlUtils.ExecuteScalar(string.Format("SELECT LimitAccess  FROM  j_karbar WHERE Code = {0}", UserCode.ToString()), Conn); // int as string
            if (objTem != null && objTem != System.DBNull.Value)
                strTem = objTem.ToString();
            return strTem.Contains("V");
        }

        /// <summary>
        /// Same check as the overload above, but with its own connection string.
        /// </summary>
        public static bool IsFinalSigner(int UserCode, string ConnStr)
        {
            string strTem = string.Empty;
            object objTem = GlUtils.ExecuteScalar(string.Format("SELECT LimitAccess  FROM  j_karbar WHERE Code = {0}", UserCode.ToString()), ConnStr); // int as string
            if (objTem != null && objTem != System.DBNull.Value)
                strTem = objTem.ToString();
            return strTem.Contains("V");
        }

        public static string GetUserFulName(int UserCode, SqlConnection Conn)
        {
            string strTem = string.Empty;
            object objTem = GlUtils.ExecuteScalar(string.Format("SELECT Full_Name  FROM  j_karbar WHERE Code = {0}", UserCode.ToString()), Conn); // int as string
            if (objTem != null && objTem != System.DBNull.Value)
                strTem = objTem.ToString();
            return strTem;
        }

        #endregion

        #region Public Function

        /// <summary>
        /// Excludes only code 0, so negative codes are included; the Active and InActive variants
        /// keep only codes above 0.
        /// </summary>
        public static DataTable GetDatatable(bool WithBlankRecord = false)
        {
            string strSQL = "select * from j_karbar where code<>0 order by full_name";
            return GetData(UserSession.ConnStr.ToString(), strSQL, WithBlankRecord);
        }

        public static DataTable GetDatatable_Active(bool WithBlankRecord = false)
        {
            // Status 0 is the active filter, which matches the default false from the blank
            // constructor.
            string strSQL = "select * from j_karbar where code > 0 AND Status = 0 order by full_name";
            return GetData(UserSession.ConnStr.ToString(), strSQL, WithBlankRecord);
        }

        public static DataTable GetDatatable_InActive(bool WithBlankRecord = false)
        {
            string strSQL = "select * from j_karbar where code > 0 AND Status = 1 order by full_name";
            return GetData(UserSession.ConnStr.ToString(), strSQL, WithBlankRecord);
        }

        public static DataTable GetDatatable_InActive(string ConnStr, bool WithBlankRecord = false)
        {
            string strSQL = "select * from j_karbar where code > 0 AND Status = 1 order by full_name";
            return GetData(ConnStr, strSQL, WithBlankRecord);
        }

        /// <summary>
        /// Loads the whole result into a DataTable. With WithBlankRecord, a row is inserted at
        /// index 0 with Code 0 and zeros or an empty string in the non-nullable-looking columns,
        /// and every other column left as DBNull. Code 0 never appears in these queries' results,
        /// so the blank row cannot duplicate a real one. The query must return those five column
        /// names, otherwise setting them throws.
        /// </summary>
        private static DataTable GetData(string ConnStr, string strQuery, bool WithBlankRecord)
        {
            DataTable dt = new DataTable();
            using (SqlConnection cnn = new SqlConnection(ConnStr))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand(strQuery, cnn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader()) { dt.Load(reader); }
                }
            }

            if (WithBlankRecord)
            {
                DataRow dr = dt.NewRow();
                dr["Code"] = 0;
                dr["ReportFormat"] = string.Empty;
                dr["Status"] = 0;
                dr["Sex"] = 0;
                dr["IsDefaultUserCode"] = 0;
                dt.Rows.InsertAt(dr, 0);
            }
            return dt;
        }

        /// <summary>
        /// Returns Full_Name and Code for zero or more matching users. Unlike the login
        /// constructor, the name is only trimmed and not passed through StandardizeFarsiCharacters.
        /// </summary>
        public static DataTable GetDatatable(string UserName, string UserPass)
        {
            DataTable dt = new DataTable();
            string strSQL = "select Full_Name,Code from j_karbar where  ltrim(rtrim(Name)) = @Name AND ltrim(rtrim(Password)) = @Password";
            using (SqlConnection cnn = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand(strSQL, cnn))
                {
                    cmd.Parameters.AddWithValue("@Name", UserName.Trim());
                    cmd.Parameters.AddWithValue("@Password", (object)Cryptographer.Encrypt(UserPass.Trim(), "315") ?? string.Empty);
                    using (SqlDataReader reader = cmd.ExecuteReader()) { dt.Load(reader); }
                }
            }
            return dt;
        }

        /// <summary>
        /// Matches on the trimmed name alone; several rows come back when several users share a
        /// name.
        /// </summary>
        public static DataTable GetDatatable(string UserName)
        {
            DataTable dt = new DataTable();
            string strSQL = "select Full_Name,Code from j_karbar where  ltrim(rtrim(Name)) = @Name ";
            using (SqlConnection cnn = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand(strSQL, cnn))
                {
                    cmd.Parameters.AddWithValue("@Name", UserName.Trim());
                    using (SqlDataReader reader = cmd.ExecuteReader()) { dt.Load(reader); }
                }
            }
            return dt;
        }

        /// <summary>
        /// True when another row with a different Code has the same trimmed name and the same
        /// encrypted trimmed password. Pass the user's own Code so that an existing row is not
        /// counted against itself. Name is sent untrimmed while the column side is trimmed, so "
        /// ali " never matches "ali".
        /// </summary>
        public static bool UserIsDuplicateWithSamePass(string UserPass, string Name, int Code, SqlConnection Conn, SqlTransaction trn)
        {
            bool blnResult = false;

            string strSQL = @"SELECT COUNT(*) FROM J_KARBAR WHERE ltrim(rtrim(Password)) = @Password AND ltrim(rtrim(NAME)) =@Name AND Code <> @Code";

            int intTem;
            using (SqlCommand cmd = new SqlCommand(strSQL, Conn, trn))
            {
                cmd.Parameters.AddWithValue("@Password", (object)Cryptographer.Encrypt(UserPass.Trim(), "315") ?? string.Empty);
                cmd.Parameters.AddWithValue("@Name", (object)Name ?? string.Empty);
                cmd.Parameters.AddWithValue("@Code", Code);
                // COUNT(*) always yields one int row, so the direct unboxing cannot meet a null.
                intTem = (int)cmd.ExecuteScalar();
            }
            
            if (intTem > 0)
                blnResult = true;
            return blnResult;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Writes every persisted field as a new row using the caller's connection and optional
        /// transaction. Code must not already exist, which the blank constructor's max plus one
        /// provides for a single writer. A null parameter value is treated as not supplied and
        /// raises a SqlException, so LimitAccess and datestart, which the blank constructor leaves
        /// null, need values first. Email is the only string given a fallback.
        /// </summary>
        public void Insert(SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand myCommand = new SqlCommand())
            {
                myCommand.Connection = Conn;
                if (trn != null)
                    myCommand.Transaction = trn;
                myCommand.CommandText = " INSERT INTO J_KARBAR (Code, Vahed, Name, Full_Name, Dakheli_Name, Password, Emza, ZirEmza, Unit_Code, Acc_right, LimitAccess, EmzaImg, datestart, Address, Tel, Email, ReplacementCode, ReportFormat, Sex, Status, IsDefaultUserCode, UserTheme)VALUES(@Code, @Vahed, @Name, @Full_Name, @Dakheli_Name, @Password, @Emza, @ZirEmza, @Unit_Code, @Acc_right, @LimitAccess, @EmzaImg, @datestart, @Address, @Tel, @Email, @ReplacementCode, @ReportFormat, @Sex, @Status, @IsDefaultUserCode, @UserTheme)";

                myCommand.Parameters.Add("@Code", this.Code);
                myCommand.Parameters.Add("@Vahed", this.Vahed);
                myCommand.Parameters.Add("@Name", this.Name);
                myCommand.Parameters.Add("@Full_Name", this.Full_Name);
                myCommand.Parameters.Add("@Dakheli_Name", this.Dakheli_Name);
                myCommand.Parameters.Add("@Password", Cryptographer.Encrypt(this.Password, "315"));
                myCommand.Parameters.Add("@Emza", this.EmzaTitle);
                myCommand.Parameters.Add("@ZirEmza", this.ZirEmza);
                myCommand.Parameters.Add("@Unit_Code", this.Unit_Code);
                myCommand.Parameters.Add("@Acc_right", this.Acc_right);
                myCommand.Parameters.Add("@LimitAccess", this.LimitAccess);
                // Mutates the object itself, so after Insert EmzaImg is an empty array rather than
                // null, and HaveEmzaImage remains false.
                if (this.EmzaImg == null)
                    this.EmzaImg = new byte[0];
                myCommand.Parameters.Add("@EmzaImg", this.EmzaImg);
                myCommand.Parameters.Add("@datestart", this.datestart);
                myCommand.Parameters.Add("@Address", this.Address);
                myCommand.Parameters.Add("@Tel", this.Tel);
                myCommand.Parameters.Add("@ReplacementCode", this.ReplacementCode);
                myCommand.Parameters.Add("@ReportFormat", this.ReportFormat);
                myCommand.Parameters.Add("@Sex", this.Sex);
                myCommand.Parameters.Add("@Status", this.Status);
                myCommand.Parameters.Add("@IsDefaultUserCode", this.IsDefaultUserCode);
                myCommand.Parameters.Add("@UserTheme", this.UserTheme);
                myCommand.Parameters.Add("@Email", (object)this.Email ?? string.Empty);
                myCommand.ExecuteNonQuery();
                // Runs only after the insert succeeds, because an exception from ExecuteNonQuery
                // skips it.
                GlVariables.SetSystemSetting();
            }
        }

        /// <summary>
        /// Convenience wrapper that opens its own connection and turns any exception into a message
        /// with a fixed prefix; an empty return means success.
        /// </summary>
        public string Update(string ConnStr)
        {
            string strTem = string.Empty;
            try
            {
                using (SqlConnection Conn = new SqlConnection(ConnStr))
                {
                    Conn.Open();
                    this.Update(Conn);
                }
            }
            catch (Exception ex)
            {
                strTem = "خطا - " + ex.Message;
            }
            return strTem;
        }

        public void Update(SqlConnection Conn, SqlTransaction trn = null)
        {
            using (SqlCommand myCommand = new SqlCommand())
            {
                myCommand.Connection = Conn;
                if (trn != null)
                    myCommand.Transaction = trn;
                myCommand.CommandText = "UPDATE  j_Karbar SET Vahed = @Vahed,Name = @Name,Full_Name=@Full_Name,Dakheli_Name=@Dakheli_Name,Password=@Password,Emza=@EmzaTitle,ZirEmza=@ZirEmza,Unit_Code=@Unit_Code,Acc_right=@Acc_right,LimitAccess=@LimitAccess,EmzaImg=@EmzaImg,datestart=@datestart,Address=@Address,Tel=@Tel,Email=@Email,ReplacementCode=@ReplacementCode,ReportFormat=@ReportFormat,Sex=@Sex,Status=@Status,IsDefaultUserCode=@IsDefaultUserCode  WHERE Code = @Code";
                myCommand.Parameters.Add("@Code", this.Code);
                myCommand.Parameters.Add("@Vahed", this.Vahed);
                myCommand.Parameters.Add("@Name", this.Name);
                myCommand.Parameters.Add("@Full_Name", this.Full_Name);
                myCommand.Parameters.Add("@Dakheli_Name", this.Dakheli_Name);
                myCommand.Parameters.Add("@Password", Cryptographer.Encrypt(this.Password, "315"));
                myCommand.Parameters.Add("@EmzaTitle", this.EmzaTitle);
                myCommand.Parameters.Add("@ZirEmza", this.ZirEmza);
                myCommand.Parameters.Add("@Unit_Code", this.Unit_Code);
                myCommand.Parameters.Add("@Acc_right", this.Acc_right);
                myCommand.Parameters.Add("@LimitAccess", this.LimitAccess);
                if (this.EmzaImg == null)
                    this.EmzaImg = new byte[0];
                myCommand.Parameters.Add("@EmzaImg", this.EmzaImg);
                myCommand.Parameters.Add("@datestart", this.datestart);
                myCommand.Parameters.Add("@Address", this.Address);
                myCommand.Parameters.Add("@Tel", this.Tel);
                myCommand.Parameters.Add("@ReplacementCode", this.ReplacementCode);
                myCommand.Parameters.Add("@ReportFormat", this.ReportFormat);
                myCommand.Parameters.Add("@Sex", this.Sex);
                myCommand.Parameters.Add("@Status", this.Status);
                myCommand.Parameters.Add("@IsDefaultUserCode", this.IsDefaultUserCode);
                myCommand.Parameters.Add("@Email", (object)this.Email ?? string.Empty);
                myCommand.ExecuteNonQuery();
                GlVariables.SetSystemSetting();
            }
        }

        /// <summary>
        /// Deletes a user only when none of twelve tables reference the code. The reference counts
        /// run against UserSession.ConnStr while the DELETE uses connStr, so both must point at the
        /// same database for the check to apply. An empty return means the row was deleted, or that
        /// no row had that code; otherwise the result is the delete exception's message or a fixed
        /// refusal text. An exception from the count queries is not caught.
        /// </summary>
        public static string Delete(int Code, string connStr)
        {
            string strResult = string.Empty;
            
            //نباید از این کاربر در ورودی، خروجی، بایگانی، شرح ارجاع و گردشکار استفاده شده باشد

            int inputRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM INPUT WHERE Girande = {0} OR Location = {0} OR User_Code = {0} OR Erja_Code = {0}", Code.ToString()), UserSession.ConnStr);
            int sharhErjaInputRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM SharhErjaInput WHERE User_Code = {0} OR User_Code2 = {0} OR AzUser_Code = {0} OR Girande = {0}", Code.ToString()), UserSession.ConnStr);
            int paygiriInputRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM PaygiriInput WHERE Girande = {0} OR ToUser = {0} OR Code = {0}", Code.ToString()), UserSession.ConnStr);
            int typeOfBayganiRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM TypeOfBaygani WHERE CodeUser = {0} ", Code.ToString()), UserSession.ConnStr);
            int typeOfDscrRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM TypeOfDscr WHERE User_Code = {0} ", Code.ToString()), UserSession.ConnStr);
            int outputRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM Output WHERE Sabt_Code = {0} OR Emza_Code = {0} OR Type_Code = {0}", Code.ToString()), UserSession.ConnStr);
            int sharhErjaOutputRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM SharhErjaOutput WHERE Type_Code = {0} OR User_Code1 = {0} OR User_Code2 = {0}", Code.ToString()), UserSession.ConnStr);
            int parafTableRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM ParafTable WHERE SignerCode = {0} ", Code.ToString()), UserSession.ConnStr);
            int jGirandeRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM j_Girande WHERE Girande = {0} ", Code.ToString()), UserSession.ConnStr);
            int calDateTimeRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM CalDateTime WHERE User_Code = {0} ", Code.ToString()), UserSession.ConnStr);
            int myBayRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM MyBay WHERE Girande = {0} OR User_Code = {0}", Code.ToString()), UserSession.ConnStr);
            int emailBoxRows = (int)GlUtils.ExecuteScalar(string.Format("SELECT Count(*) FROM EmailBox WHERE From_Code = {0} OR User_Code = {0} ", Code.ToString()), UserSession.ConnStr);

            // Any single reference blocks deletion; for example, one EmailBox row with From_Code
            // equal to the code is enough.
            if ((inputRows + sharhErjaInputRows + paygiriInputRows + typeOfBayganiRows + typeOfDscrRows + outputRows + sharhErjaOutputRows + parafTableRows + jGirandeRows + calDateTimeRows + myBayRows + emailBoxRows)==0)
            {
                try
                {
                    using (SqlConnection Conn = new SqlConnection(connStr))
                    using (SqlCommand myCommand = new SqlCommand())
                    {
                        myCommand.CommandText = "DELETE  j_karbar WHERE Code = @Code";
                        myCommand.Parameters.Add("@Code", Code);
                        myCommand.Connection = Conn;
                        myCommand.Connection.Open();
                        myCommand.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    strResult = ex.Message;
                }
            }
            else
            {
                strResult = "امکان حذف وجود ندارد، از این کد قبلا در نامه ها و ارجاعات استفاده شده";
            }
            return strResult;
        }

        /// <summary>
        /// Writes the image bytes to EmzaImg.jpg in UserInfo.TmpDirectory, so SaveUserInfo must
        /// have run first. Every exception, including one from a null EmzaImg, is swallowed, so a
        /// failure leaves no file and gives no signal.
        /// </summary>
        public void CreateEmzaImageInTmpFolder()
        {
            try
            {
                GlUtils.CnvByteArrrayToFile(UserInfo.TmpDirectory + "EmzaImg.jpg", this.EmzaImg);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Sets the stored image of the given code to an empty value, which GetData later treats as
        /// no image because it is shorter than 10 bytes. Any exception raised in the block is
        /// caught and its message returned; an empty string means success.
        /// </summary>
        public static string DeleteEmzaImg(int Code)
        {
            string resultStr = string.Empty;
                try
                {
                    using (SqlConnection cnn = new SqlConnection(UserSession.ConnStr.ToString()))
                    {
                        cnn.Open();
                        string strSQL = "update j_karbar set EmzaImg = '' where code=@code";
                        using (SqlCommand cmd = new SqlCommand(strSQL, cnn))
                        {
                            cmd.Parameters.Add("@code", SqlDbType.VarChar).Value = Code;
                            cmd.Parameters.Add("@EmzaImg", SqlDbType.Image).Value = GlUtils.CnvFileToByteArray(UserInfo.TmpDirectory + "EmzaImg.jpg");
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (Exception ex)
                {
                    resultStr = ex.Message;
                }
                return resultStr;
        }

        /// <summary>
        /// Builds a fixed two-row list with codes "1" and "2" stored as strings. The Sex field
        /// defaults to 0, which matches neither row.
        /// </summary>
        public static DataTable GetGenderDataTable()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("Code", typeof(string));
            dt.Columns.Add("Name", typeof(string));
            dt.Rows.Add(1, "مرد");
            dt.Rows.Add(2, "زن");
            return dt;
        }
        #endregion
    }
    #endregion
}
