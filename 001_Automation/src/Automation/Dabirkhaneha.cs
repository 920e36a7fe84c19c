/*
 * Keeps a registry of yearly databases in the Dabirkhane table of the security database, and
 * builds a new year's databases from the previous year's entries. The read methods all go through
 * GetData, which opens a connection from UserSession.SecurityConnectionString and loads one result
 * set into a DataTable. CreateDabirkhane drives creation: for each prior-year row it derives a new
 * name with GetNewDatabaseName, registers it, issues CREATE DATABASE against master, and calls
 * CreateTables to lay down every table, procedure, function and lookup row. It then hands off to
 * RepairDatabase. Each step needs what the step before it made, so their order cannot change.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;

namespace Automation {
    /// <summary>
    /// Holds only static members and no instance state. Each method that touches a database opens
    /// its own connection, so the query methods can be called in any order. Only the creation steps
    /// driven by CreateDabirkhane depend on order.
    /// </summary>
    public class Dabirkhaneha {
        /// <summary>
        /// Does nothing; no instance is needed to reach the static methods.
        /// </summary>
        public Dabirkhaneha() {
        }

        /// <summary>
        /// Returns DSCR and DatabaseName of every registry row whose Year equals the trimmed
        /// argument, sorted by DSCR. A year with no rows yields an empty table that still has both
        /// columns, because Load takes the schema from the reader. A null Year throws
        /// NullReferenceException at Trim, before any connection is opened.
        /// </summary>
        public static DataTable GetDataTable_ByYear(string Year) {
            // The year is bound through @Year instead of being spliced into the text, so it
            // reaches the server as a value and its characters are never parsed as SQL.
            string StrQuery = "select DSCR, DatabaseName from Dabirkhane  " +
                       "where Year = @Year order by DSCR";
            return GetData(StrQuery, new SqlParameter("@Year", Year.Trim()));
        }
        /// <summary>
        /// Shared reader for the query methods. It runs StrQuery on a new connection with any given
        /// parameters and copies the whole result set into a new DataTable. The connection, command
        /// and reader each sit in a using block, so all three are disposed even when Open,
        /// ExecuteReader or Load throws. In that case the exception reaches the caller and no table
        /// is returned.
        /// </summary>
        private static DataTable GetData(string StrQuery, params SqlParameter[] Parameters) {
            DataTable SDt = new DataTable();
            using (SqlConnection Conn = new SqlConnection(UserSession.SecurityConnectionString)) {
                Conn.Open();
                using (SqlCommand Cmd = new SqlCommand(StrQuery, Conn)) {
                    // Called with no extra arguments, params supplies an empty array, not null, so
                    // AddRange adds nothing. Null arrives only when a caller passes null
                    // explicitly. A SqlParameter can belong to only one parameter collection; that
                    // holds here because every caller builds its parameters fresh for each call.
                    if (Parameters != null)
                        Cmd.Parameters.AddRange(Parameters);
                    using (SqlDataReader Dr = Cmd.ExecuteReader()) {
                        // Load reads every row and takes the column names and types from the
                        // reader's schema, so the table's columns follow the query's select list
                        // in name and order.
                        SDt.Load(Dr);
                    }
                }
            }
            return SDt;
        }
        /// <summary>
        /// Returns every registry row with DSCR, DatabaseName and Year. There is no ORDER BY, so
        /// the row order is whatever the server returns.
        /// </summary>
        public static DataTable GetDataTable_All() {
            string StrQuery = "select DSCR, DatabaseName, Year " +
                "from Dabirkhane ";
            return GetData(StrQuery);
        }
        /// <summary>
        /// Lists Year and DatabaseName for the registry rows whose DatabaseName, passed through
        /// GlUtils.GetDbNameWithoutYear, matches the same call on UserSession.DatabaseName. All
        /// rows are fetched and the filtering happens in memory, so every call reads the whole
        /// Dabirkhane table.
        /// </summary>
        public static DataTable GetDataTable_Years() {
            string StrQuery;
            DataTable sDt = null;
            DataTable sDt0 = new DataTable();
            DataRow myNewRow;
            // The result schema is declared by hand with two string columns, so a session with no
            // matching rows still gets a table with Year and DatabaseName to bind against.
            sDt0.Columns.Add("Year", typeof(String));
            sDt0.Columns.Add("DatabaseName", typeof(String));
            StrQuery = "select  Year, DatabaseName "
                + " from Dabirkhane";

            // The query has no WHERE clause; the loop below does the only selection.
            sDt = GetData(StrQuery);
            foreach (DataRow row in sDt.Rows) {
                // String == is ordinal and case-sensitive, so a row is kept only when the two
                // results are exactly equal. The row's name is upper-cased before
                // GetDbNameWithoutYear, and the session's result is upper-cased after it. A DBNull
                // DatabaseName becomes an empty string through ToString. A null session name
                // throws here, on the first row.
                if (GlUtils.GetDbNameWithoutYear(row["DatabaseName"].ToString().ToUpper()) == GlUtils.GetDbNameWithoutYear(UserSession.DatabaseName.ToString()).ToUpper()) {
                    // Each match is copied field by field into a new row of sDt0, and rows that do
                    // not match are dropped.
                    myNewRow = sDt0.NewRow();
                    myNewRow["Year"] = row["Year"];
                    myNewRow["DatabaseName"] = row["DatabaseName"];
                    sDt0.Rows.Add(myNewRow);
                }
            }
            // The returned table is never null; it is empty when no registry row matched or when
            // Dabirkhane is empty.
            return sDt0;
        }
        /// <summary>
        /// Builds the next year's database name by replacing the last underscore-separated segment
        /// of OldDatabaseName with Year, then joining the segments again with underscores. Example:
        /// "Db_X_7" with Year "8" splits into [Db, X, 7], becomes [Db, X, 8] and rejoins as
        /// "Db_X_8". A name without an underscore is one segment, so the whole name is replaced:
        /// "Db" gives "8". Both arguments are trimmed, and a null in either throws.
        /// </summary>
        public static string GetNewDatabaseName(string OldDatabaseName, string Year) {
            string sNewDatabaseName = string.Empty;
            // Split keeps empty segments, so a trailing underscore makes the empty last segment
            // the one replaced: "Db_" with Year "8" gives "Db_8". Underscores inside the name are
            // kept, because only the last segment changes.
            string[] Arr = OldDatabaseName.Trim().Split('_');
            // Split always returns at least one element, so Arr.Length - 1 is never negative, even
            // for an empty name.
            Arr[Arr.Length - 1] = Year.Trim();
            sNewDatabaseName = Arr[0];
            // Starts from segment 0 and appends "_" plus each later segment, which puts back every
            // separator Split removed. For a single segment the loop body never runs and the
            // result is just Year.
            for (int i = 1; i <= Arr.Length - 1; i++)
                sNewDatabaseName = sNewDatabaseName + "_" + Arr[i];
            return sNewDatabaseName;
        }
        /// <summary>
        /// Creates the databases for Year by copying the previous year's registry. Each Dabirkhane
        /// row with Year equal to Year - 1 gets, in turn, a renamed registry row, a new database,
        /// the full schema and the character repair step; one row finishes before the next starts.
        /// Nothing runs in a transaction, so if a step throws midway, the rows and databases
        /// already made stay and the exception reaches the caller. With no prior-year rows only
        /// RepairDB runs.
        /// </summary>
        public static void CreateDabirkhane(int Year) {
            string StrQuery;
            // The connection is created before the try, so the finally block disposes it whether
            // Open, the lookup or any later creation step fails.
            SqlConnection Conn = new SqlConnection(UserSession.SecurityConnectionString);
            try {
                Conn.Open();
                // The previous year is formatted into a quoted literal: for Year 8 the filter
                // reads Year = '7'. The DSCR ordering sets the order in which the new databases
                // are created and registered.
                StrQuery = string.Format("select DatabaseName,DSCR  from Dabirkhane  " +
                    "where Year = '{0}' order by DSCR", (Year - 1).ToString());
                // The prior-year rows are read through TableHandler's Table property over the
                // already open Conn. The inserts below reuse this same connection.
                DataTable rsDabirkhane = new CSCode.DBManager.TableHandler(Conn, "dabir", StrQuery).Table;
                string sDbName, sConnectionString;
                foreach (DataRow dr in rsDabirkhane.Rows) {
                    // The name is derived from the old row's DatabaseName, so each prior-year
                    // database leads to exactly one new database whose name differs only in its
                    // last segment.
                    sDbName = GetNewDatabaseName(dr["DatabaseName"].ToString(), Year.ToString());
                    // Both text values have their single quotes doubled so they stay inside their
                    // SQL literals; the year comes from an int and needs no escaping. The row is
                    // registered before the database exists, so if CREATE DATABASE then fails,
                    // this registry row remains.
                    StrQuery = string.Format("INSERT INTO Dabirkhane (DatabaseName,DSCR,Year) VALUES ('{0}','{1}', '{2}')", sDbName.Replace("'", "''"), dr["DSCR"].ToString().Replace("'", "''"), Year.ToString());
                    GlUtils.ExecuteNonQuery(StrQuery, Conn, 15);
                    // sDbName goes into the statement unquoted, so it must already be a valid SQL
                    // Server identifier. ARABIC_CI_AS is the collation every column in
                    // CreateTables declares. Being case-insensitive, it also lets later statements
                    // name objects in a different case than they were created with.
                    StrQuery = "Create  DATABASE  " + sDbName + " COLLATE ARABIC_CI_AS";
                    // Runs over a separate connection whose Initial Catalog is master, because the
                    // new database cannot be the catalog before it exists. The server is taken
                    // from UserSession.DatabaseServerAdd.
                    GlUtils.ExecuteNonQuery(StrQuery, "uid=<DB_USER>;pwd=<DB_PASSWORD>;Initial Catalog= master; Data Source=" + UserSession.DatabaseServerAdd, 15);

                    // Must come after the CREATE DATABASE above, because CreateTables opens its
                    // connection with the new name as Initial Catalog.
                    CreateTables(sDbName);
                    // Points at the new database on the same server and is used only for the
                    // repair call that follows.
                    sConnectionString = string.Format("uid=<DB_USER>;pwd=<DB_PASSWORD>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= {0};Data Source={1}", sDbName, UserSession.DatabaseServerAdd);
                    // Called once for each new database after CreateTables has finished, so the
                    // whole schema and the seeded lookup rows already exist when it runs.
                    RepairDatabase.RepairFarsiCharacters(sConnectionString);
                }
                // Called once after the loop rather than once per database, and it still runs when
                // the previous year had no rows.
                RepairDatabase.RepairDB();
            } finally {
                Conn?.Dispose();
            }
        }
        /// <summary>
        /// Lays down the complete schema of a yearly database named DbName: tables with their keys,
        /// stored procedures, the ParseIndices function and the rows of four lookup tables. Every
        /// statement runs on one reused command, one after another. Only the PK_Matn key is
        /// guarded, so any other failure throws out of the method and the statements after it never
        /// run. That includes an object that already exists, so a second run on the same database
        /// stops at the first CREATE TABLE.
        /// </summary>
        public static void CreateTables(string DbName) {
            // The catalog is DbName itself, so the database must already exist on
            // UserSession.DatabaseServerAdd. The name is concatenated into the connection string
            // exactly as passed.
            SqlConnection Conn = new SqlConnection("uid=<DB_USER>;pwd=<DB_PASSWORD>;Initial Catalog= " + DbName + ";Data Source=" + UserSession.DatabaseServerAdd);
            Conn.Open();
            SqlCommand Cmd = new SqlCommand();
            Cmd.Connection = Conn;
            // The 600-second limit applies to every statement below, because this single command
            // object is reused for all of them.
            Cmd.CommandTimeout = 600;
            // Tables whose key spans several columns are created first and get their clustered
            // primary key from a separate ALTER right after, as ATFI does here.
            Cmd.CommandText = "CREATE TABLE [dbo].[ATFI]  (  " + Environment.NewLine +
                                "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL  , " + Environment.NewLine +
                                "[SHOM_ATFI] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL  , " + Environment.NewLine +
                                "[DATE_ATFI] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL  , " + Environment.NewLine +
                                "[CHANGE] [bit] NULL , " + Environment.NewLine +
                                "[TEXT_SHAPE] [varchar] (1) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine +
                                ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();
            // The table is still empty when the key is added. From then on, a second row with the
            // same SHOM_SABT, SHOM_ATFI and DATE_ATFI is rejected.
            Cmd.CommandText = "ALTER TABLE [dbo].[ATFI] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_ATFI] PRIMARY KEY  CLUSTERED \t([SHOM_SABT],[SHOM_ATFI],[DATE_ATFI]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();
            // ATFI1 repeats ATFI's first three columns, all nullable and without a key, and adds
            // the TYPE_CODE, TYPE_DATE and TYPE_TIME triple. The DeleteAll procedures further down
            // remove its rows either by that triple or by SHOM_SABT.
            Cmd.CommandText = "CREATE TABLE [dbo].[ATFI1] (  " + Environment.NewLine +
                                        "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                                        "[SHOM_ATFI] [nvarchar] (20) COLLATE Arabic_CI_AS NULL ,  " + Environment.NewLine +
                                        "[DATE_ATFI] [nvarchar] (20) COLLATE Arabic_CI_AS NULL ,  " + Environment.NewLine +
                                        "[TYPE_CODE] [int] NULL , " + Environment.NewLine +
                                        "[TYPE_TIME] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                                        "[TYPE_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL ,  " + Environment.NewLine +
                                        "[CHANGE] [bit] NULL ,  " + Environment.NewLine +
                                        "[TEXT_SHAPE] [varchar] (1) COLLATE Arabic_CI_AS NULL   " + Environment.NewLine +
                                        ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            // NodePath is the primary key. unit_code is an IDENTITY that starts at 1 and rises by
            // 1 with each insert, so callers never supply it. DepartmentCode falls back to an
            // empty string when an insert omits it.
            Cmd.CommandText = "CREATE TABLE [dbo].[OrganizationTree] (  " + Environment.NewLine + "[NodePath] [nvarchar] (100) COLLATE Arabic_CI_AS NOT NULL  PRIMARY KEY, " + Environment.NewLine + "[DepartmentName] [nvarchar] (150) COLLATE Arabic_CI_AS NULL,  " + Environment.NewLine + "[unit_code] [bigint] IDENTITY(1,1) NOT NULL,  " + Environment.NewLine + "[DepartmentCode] [nvarchar] (12) COLLATE Arabic_CI_AS NOT NULL DEFAULT ''  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            // Holds one row per user and date: the key added next is (User_code, dDate). Dates
            // here, as in the other tables, are stored as nvarchar(10) text rather than a date
            // type.
            Cmd.CommandText = "CREATE TABLE [dbo].[CalDateTime] (  " + Environment.NewLine + "[User_code] [int] NOT NULL , " + Environment.NewLine + "[dDate] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[Dscr] [nvarchar] (255) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[MailRead] [bit] NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[CalDateTime] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_CalDateTime] PRIMARY KEY  CLUSTERED \t([User_code],[dDate]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // DAYSOFF has no key and no NOT NULL columns, so duplicate or entirely empty rows are
            // accepted.
            Cmd.CommandText = " CREATE TABLE [dbo].[DAYSOFF] (  " + Environment.NewLine + "[Code] [int] NULL , " + Environment.NewLine + "[DATEOFF] [nvarchar] (10) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            // MsgID is the IDENTITY primary key, so Code, the column sp_EmailBox matches on, need
            // not be unique. An update through that procedure therefore changes every row sharing
            // the given Code. ReferenceTag defaults to an empty string and WithSound to 0.
            Cmd.CommandText = "CREATE TABLE [dbo].[EmailBox] ( " + Environment.NewLine +
            "[Code] [int] NOT NULL , " + Environment.NewLine +
            "[From_Code] [int] NULL , " + Environment.NewLine +
            "[User_Code] [int] NULL , " + Environment.NewLine +
            "[Subject] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
            "[Message] [ntext]  COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
            "[ReadMess] [bit] NULL , " + Environment.NewLine +
            "[dDate] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
            "[tTime] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
            "[FileName] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
            "[ImgName] [image] NULL,  " + Environment.NewLine +
            "[Archive] [bit] NULL,  " + Environment.NewLine +
            "[ReferenceTag]  NVARCHAR(50) NULL  DEFAULT '', " + Environment.NewLine +
            "[WithSound]  [bit]  DEFAULT '0',  " + Environment.NewLine +
            "[MsgID] [bigint]   NOT NULL IDENTITY  PRIMARY KEY " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Attachment rows are tied to messages only through Code, which sp_EmailFiles fills.
            // AttachID numbers each row on its own.
            Cmd.CommandText = "CREATE TABLE [dbo].[EmailBoxFiles] ( " + Environment.NewLine +
                        "[Code] [int] NULL , " + Environment.NewLine +
                        "[FileName] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                        "[FileImage] [image] NULL,  " + Environment.NewLine +
                        "[AttachID] [bigint]   NOT NULL IDENTITY  PRIMARY KEY " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Rows arrive through both sp_FileInput and sp_FilePay. Neither procedure lists
            // KarbarCode, so their rows get its default of 0.
            Cmd.CommandText = "CREATE TABLE [dbo].[FileInput] (  " + Environment.NewLine +
                            "[ShomSabt] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                            "[Serial] [nvarchar] (2) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                            "[FileName] [nvarchar] (200) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                            "[FileImage] [image] NULL,  " + Environment.NewLine +
                            "[KarbarCode] [int] Not NULL default 0,  " + Environment.NewLine +
                            "[FileInputID] [bigint] IDENTITY  primary key  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Group_Users is a single varchar(2000) text column rather than a separate link table,
            // and the table has no key.
            Cmd.CommandText = "CREATE TABLE [dbo].[Grouping] ( " + Environment.NewLine +
                            "[User_Code] [int] NULL , " + Environment.NewLine +
                            "[Group_Code] [int] NULL , " + Environment.NewLine +
                            "[Group_Name] [nvarchar] (30) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                            "[Group_Users] [varchar] (2000) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine +
                            ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Input holds one row per recipient, location and serial of a registered incoming
            // item, and POASP_ErjaeNameVarede adds and moves its rows. Inserts that omit a column
            // get these defaults: empty text for SABT_DATE, ActivateDate and
            // DakheliOutPutShomSabt, '0' for Dakheli and 0 for Roonevesht. TotalErjaCode is
            // nvarchar(3000), and the procedure appends a comma and a code to it on every
            // referral.
            Cmd.CommandText = "CREATE TABLE [dbo].[Input] ( " + Environment.NewLine + "[NOE_NAMEH] [tinyint] NULL , " + Environment.NewLine + "[SHOM_NAME] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TAR_NAMEH] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[SNDR_TYPE] [int] NULL , " + Environment.NewLine + "[sender_name] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[SendMethod] [tinyint] NULL , " + Environment.NewLine + "[GIRANDE] [int] NOT NULL , " + Environment.NewLine + "[LOCATION] [int] NOT NULL , " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[SerialNo] [int] NOT NULL , " + Environment.NewLine + "[SABT_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL  DEFAULT '' , " + Environment.NewLine + "[IN_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[SABT_TIME] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[USER_CODE] [int] NULL , " + Environment.NewLine + "[SHARH_PAY] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ATPAY] [tinyint] NULL , " + Environment.NewLine + "[MOZOU1] [nvarchar] (150) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[KholaseMokatebe] [nvarchar] (300) COLLATE Arabic_CI_AS NULL DEFAULT '' , " + Environment.NewLine + "[KALEMAT] [nvarchar] (60) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[CLASS_COD] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[VAZ_NAMEH] [tinyint] NULL , " + Environment.NewLine + "[ERJA_TIME] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ERJA_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[MYBAYGAN] [tinyint] NULL , " + Environment.NewLine + "[BAYGN_DAT] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[BAYGN_TIM] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[MARK] [bit] NULL , " + Environment.NewLine + "[MailRead] [bit] NULL , " + Environment.NewLine + "[CHANGE] [bit] NULL , " + Environment.NewLine +
            "[Roonevesht] [bit] NOT NULL default '0' , " + Environment.NewLine + "[Unit_Code] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Erja_Code] [int] NULL , " + Environment.NewLine + "[Dakheli] [nvarchar] (1) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0' , " + Environment.NewLine + "[Text_Shape] [varchar] (1) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TotalErjaCode] [nvarchar] (3000) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ActivateDate] [nvarchar] (10) COLLATE Arabic_CI_AS  DEFAULT '' , " + Environment.NewLine + "[DakheliOutPutShomSabt] [nvarchar] (30) COLLATE Arabic_CI_AS NOT NULL default '' " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            // The key is (GIRANDE, LOCATION, SHOM_SABT, SerialNo). This is why
            // POASP_ErjaeNameVarede gives each new recipient row the next SerialNo: two rows with
            // the same item, Girande and location must differ in serial.
            Cmd.CommandText = "ALTER TABLE [dbo].[Input] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_Input] PRIMARY KEY  CLUSTERED \t([GIRANDE],[LOCATION],[SHOM_SABT],[SerialNo]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Creates the referral procedure, which does all its work in one transaction. It
            // deletes the caller's MYBAY entry for the item when @BayganiShakhsi > 0, and builds
            // header and footer text from the names, the optional follow-up date, the date and the
            // time. It copies the Input row at LOCATION = @KodeKarbareJari for the item and
            // @Girande, and reads the SharhErjaIn text at @CurrentSerial. Then, for each recipient
            // from ParseIndices(@Girandegan), it writes an Input row, SharhErjaIn text and a
            // SharhErjaInput row, plus PaygiriInput and MYBAY rows when their inputs are given.
            Cmd.CommandText = " create PROCEDURE [dbo].[POASP_ErjaeNameVarede] " + Environment.NewLine +
        "     @RETURN_VALUE int OUTPUT , " + Environment.NewLine +
        "     @KodeKarbareJari int, " + Environment.NewLine +
        "     @NameKarbareJari nvarchar(70), " + Environment.NewLine +
        "     @ShomareSabt nvarchar(20), " + Environment.NewLine +
        "     @Girande int, " + Environment.NewLine +
        "     @KodeJaneshin int, " + Environment.NewLine +
        "     @NameJaneshin nvarchar(70), " + Environment.NewLine +
        "     @Girandegan nvarchar(MAX), " + Environment.NewLine +
        "     @KhoroojAzKartabl bit, " + Environment.NewLine +
        "     @TarikhePeigiri nvarchar(10) = NULL, " + Environment.NewLine +
        "     @TarikheRooz nvarchar(10), " + Environment.NewLine +
        "     @Saat nvarchar(8), " + Environment.NewLine +
        "     @DastooreErja nvarchar(MAX), " + Environment.NewLine +
        "     @CurrentSerial int, " + Environment.NewLine +
        "     @BayganiShakhsi int, " + Environment.NewLine +
        "     @Roonevesht bit " + Environment.NewLine +
        " AS " + Environment.NewLine +
        " BEGIN " + Environment.NewLine +
        "     BEGIN TRY " + Environment.NewLine +
        "     BEGIN TRANSACTION; " + Environment.NewLine +
        "     SET NOCOUNT ON; " + Environment.NewLine +
        "     SET @ShomareSabt = LTRIM(RTRIM(@ShomareSabt)); " + Environment.NewLine +
        "     DECLARE @FirstGirandeCode int; " + Environment.NewLine +
        "     DECLARE @SharhHead nvarchar(MAX), " + Environment.NewLine +
        "             @SharhFoot nvarchar(MAX); " + Environment.NewLine +

        "     IF @BayganiShakhsi > 0 " + Environment.NewLine +
        "     BEGIN\t " + Environment.NewLine +
        "         DELETE FROM MYBAY WHERE LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt AND User_Code= @KodeKarbareJari AND  " + Environment.NewLine +
        "                             SHAKH_COD = @BayganiShakhsi AND Girande = @Girande ; " + Environment.NewLine +
        "     END " + Environment.NewLine +

        "     IF (@KodeJaneshin > 0) BEGIN  " + Environment.NewLine +
        "         SET @SharhHead = N'(*)' + CHAR(13) + N' از:  ' + @NameKarbareJari + N' (توسط جانشین: ' + @NameJaneshin + N')' + CHAR(13); " + Environment.NewLine +
        "     END " + Environment.NewLine +
        "     ELSE " + Environment.NewLine +
        "         SET @SharhHead = N'(*)' + CHAR(13) + N' از:  ' + @NameKarbareJari + CHAR(13); " + Environment.NewLine +

        "     IF @TarikhePeigiri IS NOT NULL SET @SharhFoot = N' تاریخ پیگيری:  ' + @TarikhePeigiri + CHAR(13); " + Environment.NewLine +
        "     ELSE SET @SharhFoot = ''; " + Environment.NewLine +
        "     SET @SharhFoot = @SharhFoot + N' تاريخ ارجاع:  ' + @TarikheRooz + CHAR(13); " + Environment.NewLine +
        "     SET @SharhFoot = @SharhFoot + N' ساعت ارجاع:  ' + @Saat + CHAR(13) + CHAR(13) + CHAR(13); " + Environment.NewLine +

        "     -- <ITERATING THROUGH EACH Girande> " + Environment.NewLine +
        "     DECLARE @MaxSerial int; " + Environment.NewLine +
        "     SET  @MaxSerial = @CurrentSerial; " + Environment.NewLine +
        " ---\tSELECT @MaxSerial = MAX(SerialNo) FROM Input WHERE LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt AND GIRANDE=@Girande; " + Environment.NewLine +
        "     --SET @MaxSerial = @MaxSerial + 1; " + Environment.NewLine +

        "     DECLARE @SharhAzGhabl nvarchar(MAX); " + Environment.NewLine +
        "     DECLARE @NoeName tinyint, @ShomareName nvarchar(20), @TarikheName nvarchar(10), @SenderType int, @SenderName nvarchar(80),  " + Environment.NewLine +
        "     @SabtDate nvarchar(10), @InDate nvarchar(10), @SabtTime nvarchar(8), @UserCode int, " + Environment.NewLine +
        "     @SharhePeivast nvarchar(50), @AtfPay tinyint, @Mozoo nvarchar(150), @Kalemat nvarchar(60), @ClassCode nvarchar(50), @VazeName tinyint, " + Environment.NewLine +
        "     @MyBaigani tinyint, @TarikheBaigani nvarchar(10), @SaateBaigani nvarchar(8), @UnitCode nvarchar(10), @Dakheli nvarchar(1), @TextShape varchar(1),  " + Environment.NewLine +
        "     @SendMethod tinyint, @TotalErjaCode nvarchar(MAX), @ShomareSabteDakheli nvarchar(30); " + Environment.NewLine +
        "     SELECT " + Environment.NewLine +
        "         @NoeName = NOE_NAMEH, @ShomareName = SHOM_NAME, @TarikheName = TAR_NAMEH, @SenderType = SNDR_TYPE, @SenderName = sender_name, " + Environment.NewLine +
        "         @SabtDate = SABT_DATE, @InDate = IN_DATE, @SabtTime = SABT_TIME, " + Environment.NewLine +
        "         @UserCode = USER_CODE, @SharhePeivast = SHARH_PAY, @AtfPay = ATPAY, @Mozoo = MOZOU1, @Kalemat = KALEMAT, @ClassCode = CLASS_COD, " + Environment.NewLine +
        "         @VazeName = VAZ_NAMEH, @MyBaigani = MYBAYGAN, @TarikheBaigani = BAYGN_DAT, @SaateBaigani = BAYGN_TIM, @UnitCode = Unit_Code, " + Environment.NewLine +
        "         @Dakheli = Dakheli, @TextShape = TEXT_SHAPE, @SendMethod = SendMethod, @TotalErjaCode = TotalErjaCode, " + Environment.NewLine +
        "         @ShomareSabteDakheli = DakheliOutPutShomSabt " + Environment.NewLine +
        "     FROM Input WHERE LOCATION=@KodeKarbareJari  " + Environment.NewLine +
        "                 AND LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt  " + Environment.NewLine +
        "                 AND Girande=@Girande " + Environment.NewLine +
        "     SELECT @SharhAzGhabl = Sharh FROM SharhErjaIn WHERE SHOM_SABT = @ShomareSabt AND GIRANDE = @Girande AND SerialNo = @CurrentSerial;\t " + Environment.NewLine +
        "     DECLARE @Iterator int, @SharhDetail nvarchar(MAX); " + Environment.NewLine +
        "     DECLARE _Cursor CURSOR LOCAL STATIC " + Environment.NewLine +
        "         FOR SELECT * FROM dbo.ParseIndices(@Girandegan); " + Environment.NewLine +
        "         OPEN _Cursor; " + Environment.NewLine +
        "         FETCH NEXT FROM _Cursor INTO @Iterator; " + Environment.NewLine +
        "         SET @FirstGirandeCode = @Iterator " + Environment.NewLine +
        "         WHILE (@@FETCH_STATUS = 0) " + Environment.NewLine +
        "         BEGIN " + Environment.NewLine +

        "             SET @SharhDetail =  " + Environment.NewLine +
        "             @SharhHead + N'به: ' +  " + Environment.NewLine +
        "             CAST( (SELECT Full_Name FROM j_karbar WHERE Code=@Iterator) AS nvarchar ) +  " + Environment.NewLine +
        "             CHAR(13) + ' دستور اقدام: ' + @DastooreErja + CHAR(13) + @SharhFoot; " + Environment.NewLine +

        "             IF (@KhoroojAzKartabl = 1) AND (@FirstGirandeCode > 0  ) " + Environment.NewLine +
        "                 BEGIN " + Environment.NewLine +
        "                             --        UPDATE Input SET LOCATION = @FirstGirandeCode, MailRead = '0', Mark = '0', ActivateDate='',  ERJA_DATE = @TarikheRooz, ERJA_TIME = @Saat,  ERJA_CODE =  @KodeKarbareJari,  Roonevesht = '0', TotalErjaCode =  TotalErjaCode + ',' + @FirstGirandeCode  WHERE (LOCATION = @KodeKarbareJari) AND  (LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt) AND (Girande = @Girande) AND (SerialNo = @CurrentSerial); " + Environment.NewLine +
        "                     UPDATE Input SET LOCATION = @FirstGirandeCode, MailRead = '0', Mark = '0', ActivateDate='',  ERJA_DATE = @TarikheRooz, ERJA_TIME = @Saat,  ERJA_CODE =  @KodeKarbareJari,  Roonevesht = '0', TotalErjaCode = @TotalErjaCode + ',' + str(@FirstGirandeCode) WHERE (LOCATION = @KodeKarbareJari) AND  (LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt) AND (Girande = @Girande) AND (SerialNo = @CurrentSerial); " + Environment.NewLine +
        "                     UPDATE SharhErjaIn SET Sharh =  @SharhAzGhabl + @SharhDetail  WHERE   (LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt) AND (Girande = @Girande) AND (SerialNo = @CurrentSerial); " + Environment.NewLine +
        "                     SET @FirstGirandeCode = -1 " + Environment.NewLine +
        "                 END " + Environment.NewLine +
        "             ELSE " + Environment.NewLine +
        "                 BEGIN\t " + Environment.NewLine +
        "                     IF (@FirstGirandeCode = -1 or @KhoroojAzKartabl <> 1) " + Environment.NewLine +
        "                     BEGIN " + Environment.NewLine +
        "                          SET @FirstGirandeCode = -2; " + Environment.NewLine +
        "                          SELECT @MaxSerial = MAX(SerialNo) FROM Input WHERE LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt AND GIRANDE=@Girande; " + Environment.NewLine +
        "                     END " + Environment.NewLine +
        "                     SET @MaxSerial = @MaxSerial + 1; " + Environment.NewLine +
        "                     INSERT INTO Input ( NOE_NAMEH, SHOM_NAME, TAR_NAMEH, SNDR_TYPE, " + Environment.NewLine +
        "                                         sender_name, GIRANDE, SHOM_SABT, SABT_DATE, IN_DATE, SABT_TIME, USER_CODE, " + Environment.NewLine +
        "                                         SHARH_PAY, ATPAY, MOZOU1, KALEMAT, CLASS_COD, VAZ_NAMEH, ERJA_TIME, ERJA_DATE, " + Environment.NewLine +
        "                                         MYBAYGAN, BAYGN_DAT, BAYGN_TIM, MARK, CHANGE, Unit_Code, " + Environment.NewLine +
        "                                         Erja_Code, Dakheli, Mailread, TEXT_SHAPE, SendMethod, LOCATION, SerialNo,  " + Environment.NewLine +
        "                                         TotalErjaCode, DakheliOutputShomSabt, Roonevesht )  " + Environment.NewLine +
        "                                 VALUES (@NoeName, @ShomareName, @TarikheName, " + Environment.NewLine +
        "                                         @SenderType, @SenderName, @Girande, @ShomareSabt ,  " + Environment.NewLine +
        "                                         @SabtDate, @InDate, @SabtTime, @UserCode, " + Environment.NewLine +
        "                                         @SharhePeivast, @AtfPay, @Mozoo, @Kalemat, @ClassCode, " + Environment.NewLine +
        "                                         @VazeName, @Saat, @TarikheRooz, @MyBaigani, " + Environment.NewLine +
        "                                         @TarikheBaigani, @SaateBaigani, 0, 0, @UnitCode, @KodeKarbareJari, @Dakheli, " + Environment.NewLine +
        "                                         '0', @TextShape, @SendMethod, @Iterator, @MaxSerial, @TotalErjaCode + ',' + CAST (@Iterator AS nvarchar), " + Environment.NewLine +
        "                                         @ShomareSabteDakheli, @Roonevesht) " + Environment.NewLine +
        "                     INSERT INTO SharhErjaIn (SHOM_SABT, Girande, SerialNo,Sharh) " + Environment.NewLine +
        "                                 VALUES ( @ShomareSabt, @Girande, @MaxSerial, @SharhAzGhabl + @SharhDetail ); " + Environment.NewLine +
        "                 END " + Environment.NewLine +
        "             IF @TarikhePeigiri IS NOT NULL  " + Environment.NewLine +
        "                 INSERT INTO PaygiriInput (Code, NoeNameh, ToUser, TarPaygir, ShomSabt, Dakheli, Text_Shape, SerialNo, Girande) " + Environment.NewLine +
        "                 VALUES (@KodeKarbareJari, @NoeName, @Iterator, @TarikhePeigiri , @ShomareSabt, @Dakheli, @TextShape, @MaxSerial, @Girande); " + Environment.NewLine +
        "             INSERT INTO SharhErjaInput (SHOM_SABT, USER_CODE, USER_CODE2, [TYPE], DDATE, TTIME, ToDate, ToTime, DSCR, dPeyGiri, " + Environment.NewLine +
        "                                         AzUser_Code, Dakheli, Girande, SerialNo) " + Environment.NewLine +
        "                 VALUES (@ShomareSabt, @KodeKarbareJari, @Iterator, 2, @TarikheRooz, @Saat, '0', '0', @DastooreErja, " + Environment.NewLine +
        "                         @TarikhePeigiri, @KodeJaneshin, @Dakheli, @Girande, @MaxSerial); " + Environment.NewLine +
        "             UPDATE SharhErjaInput SET ToDate=@TarikheRooz, ToTime=@Saat WHERE LTRIM(RTRIM(SHOM_SABT))=@ShomareSabt AND USER_CODE2=@KodeKarbareJari; " + Environment.NewLine +
        "             IF @BayganiShakhsi > 0 " + Environment.NewLine +
        "             BEGIN " + Environment.NewLine +
        "                 INSERT INTO MYBAY (SHAKH_COD, SHOM_SABT, SABT_DATE, User_Code, Girande, SerialNo) " + Environment.NewLine +
        "                     VALUES (@BayganiShakhsi, @ShomareSabt, @TarikheRooz, @KodeKarbareJari, @Girande, @MaxSerial) " + Environment.NewLine +
        "             END " + Environment.NewLine +
        "             FETCH NEXT FROM _Cursor INTO @Iterator; " + Environment.NewLine +
        "         END " + Environment.NewLine +
        "         CLOSE _Cursor " + Environment.NewLine +
        "         DEALLOCATE _Cursor " + Environment.NewLine +
        "         -- </ITERATING THROUGH EACH Girande> " + Environment.NewLine +
        "      SET  @RETURN_VALUE = 0; " + Environment.NewLine +
        "     COMMIT TRANSACTION; " + Environment.NewLine +
        "   END TRY " + Environment.NewLine +
        "   BEGIN CATCH " + Environment.NewLine +
        "       ROLLBACK TRANSACTION; " + Environment.NewLine +
        "       SET  @RETURN_VALUE = -100; " + Environment.NewLine +
        "   END CATCH " + Environment.NewLine +
        " END ";
            // With @KhoroojAzKartabl = 1, the first recipient takes over the caller's existing
            // Input row at @CurrentSerial by changing its LOCATION, and later recipients get new
            // rows numbered from MAX(SerialNo) + 1 upward. Example: with '5,9,' recipient 5 reuses
            // the row and 9 gets MAX + 1. With the flag at 0, every recipient gets a new row. An
            // empty list skips the loop and still commits. @RETURN_VALUE is 0 on success and -100
            // after a rollback.
            Cmd.ExecuteNonQuery();
            // Access rows per user, keyed next on (User_Code, Serial, Code, Group_Code); Code
            // holds a single character.
            Cmd.CommandText = "CREATE TABLE [dbo].[KarbarAccessMail] ( " + Environment.NewLine + "[User_Code] [int] NOT NULL , " + Environment.NewLine + "[Serial] [nvarchar] (2) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[Vahed] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Group_Code] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[Code] [nvarchar] (1) COLLATE Arabic_CI_AS NOT NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[KarbarAccessMail] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_KarbarAccessMail] PRIMARY KEY  CLUSTERED \t([User_Code],[Serial],[Code],[Group_Code]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // One row per pair of user codes, enforced by the (User_code, User_code1) key added
            // next; dDate and tTime are optional text.
            Cmd.CommandText = "CREATE TABLE [dbo].[LogPass] ( " + Environment.NewLine + "[User_code] [int] NOT NULL , " + Environment.NewLine + "[User_code1] [int] NOT NULL , " + Environment.NewLine + "[dDate] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[tTime] [nvarchar] (8) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[LogPass] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_LogPass] PRIMARY KEY  CLUSTERED \t([User_Code],[User_code1]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // The five-column key includes Girande and SerialNo, the values POASP_ErjaeNameVarede
            // writes with each recipient's serial. That procedure first deletes rows for the same
            // item, user, SHAKH_COD and Girande, so its later insert at @CurrentSerial does not
            // meet an older row with the same key.
            Cmd.CommandText = "CREATE TABLE [dbo].[MYBAY] ( " + Environment.NewLine + "[SHAKH_COD] [float] NOT NULL , " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[SABT_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[User_Code] [int] NOT NULL , " + Environment.NewLine + "[Girande] [int] NOT NULL , " + Environment.NewLine + "[SerialNo] [int] NOT NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[MYBAY] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_MYBAY] PRIMARY KEY  CLUSTERED \t([SHAKH_COD],[SHOM_SABT],[User_Code],[Girande],[SerialNo]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // sp_MailInput fills this table, and POASP_DeleteAtfiPayroMailInput empties it for one
            // item. MailInputID is the IDENTITY key, so one item may have several files.
            Cmd.CommandText = "CREATE TABLE [dbo].[MailInput] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[FileName] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ImgName] [image] NULL,  " + Environment.NewLine + "[MailInputID] [bigint] IDENTITY  primary key  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Serial is supplied by the caller of sp_matn rather than generated. shom_sabt
            // defaults to '0' and TextShape to '1'.
            Cmd.CommandText = "CREATE TABLE [dbo].[Matn] ( " + Environment.NewLine + "[Serial] [int] NOT NULL , " + Environment.NewLine + "[type_date] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_time] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_code] [int] NULL , " + Environment.NewLine + "[shom_sabt] [nvarchar] (25) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0' , " + Environment.NewLine + "[matn] [image] NULL , " + Environment.NewLine + "[TextShape] [varchar] (1) COLLATE Arabic_CI_AS NOT NULL DEFAULT '1'  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();
            // This is the only key added inside try/catch. If it fails, the rest of the schema is
            // still created and Matn is simply left without a primary key. [matn] finds the Matn
            // table because the database collation is case-insensitive.
            try {
                Cmd.CommandText = "ALTER TABLE [dbo].[matn] WITH NOCHECK ADD " + Environment.NewLine + "CONSTRAINT [PK_Matn] PRIMARY KEY  CLUSTERED \t([Serial]) ON [PRIMARY] ";
                Cmd.ExecuteNonQuery();
            } catch {
            }

            // Outgoing items are identified by the TYPE_CODE, TYPE_TIME and TYPE_DATE triple,
            // which the next ALTER makes the key and the DeleteAll procedures below filter on.
            // Most flags and counters default to 0, so inserts may leave them out.
            Cmd.CommandText = "CREATE TABLE [dbo].[OUTPUT] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (25) COLLATE Arabic_CI_AS NOT NULL DEFAULT 0 , " + Environment.NewLine + "[SABT_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT '', " + Environment.NewLine + "[TYPE_CODE] [int] NOT NULL , " + Environment.NewLine + "[TYPE_TIME] [nvarchar] (8) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[TYPE_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[EMZA_CODE] [int] NULL , " + Environment.NewLine + "[EMZA_TIME] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[EMZA_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[EMZA] [int] NULL , " + Environment.NewLine + "[SABT_CODE] [int] NULL , " + Environment.NewLine + "[SABT_TIME] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[SABT] [bit] NULL , " + Environment.NewLine + "[VAZ_NAMEH] [tinyint] NULL , " + Environment.NewLine + "[NOE_NAME] [int] NULL , " + Environment.NewLine + "[MOZOU] [nvarchar] (200) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[KholaseMokatebe] [nvarchar] (300) COLLATE Arabic_CI_AS NULL  DEFAULT '', " + Environment.NewLine + "[KALEMAT] [nvarchar] (60) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[nomok] [tinyint] NULL , " + Environment.NewLine + "[nosend] [tinyint] NULL , " + Environment.NewLine + "[SHARH_PAY] [nvarchar] (40) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[CLASS_COD] [nvarchar] (12) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ESLAHI] [bit] NULL , " + Environment.NewLine + "[TAMAM] [int] NULL , " + Environment.NewLine + "[MailRead] [bit] NOT NULL default 0 , " + Environment.NewLine + "[CHANGE] [int] NULL , " + Environment.NewLine + "[FORMNO] [int] NOT NULL default 0  , " + Environment.NewLine + "[Text_Shape] [nvarchar] (1) COLLATE Arabic_CI_AS NULL,  " + Environment.NewLine + "[ResponseFlag] [tinyint] NOT NULL DEFAULT 0 , " + Environment.NewLine + "[SendStatus] [tinyint] NOT NULL DEFAULT 0 , " + Environment.NewLine + "[EslahCode] [int] NOT NULL default 0  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();
            // [Output] resolves to the table created as [OUTPUT] under the case-insensitive
            // collation.
            Cmd.CommandText = "ALTER TABLE [dbo].[Output] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_Output] PRIMARY KEY  CLUSTERED \t([TYPE_CODE],[TYPE_TIME],[TYPE_DATE]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // FileOutputAttachID is an IDENTITY starting at 1 but is not declared a key.
            // AttachedFile is required. TEXTIMAGE_ON places the image data in PRIMARY as well.
            Cmd.CommandText = "CREATE TABLE [dbo].[FileOutputAttach] ( " + Environment.NewLine + "[ShomareSabt] [int] NOT NULL , " + Environment.NewLine + "[type_time] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_date] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_code] [int] NULL , " + Environment.NewLine + "[AttachedFile] [image] NOT NULL , " + Environment.NewLine + "[AttachedFileName] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[FileOutputAttachID] [bigint] IDENTITY (1, 1) NOT NULL " + Environment.NewLine + ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            // Inserts one attachment row. @type_code is float and is converted on insert to the
            // int column, so any fractional part is dropped.
            Cmd.CommandText = "CREATE PROCEDURE  [POASP_FileOutputAttach]  @type_time nvarchar(8),@type_date nvarchar(10), @type_code float,@AttachedFileName nvarchar(100),@AttachedFile image,@ShomareSabt int " + Environment.NewLine + " AS   insert into FileOutputAttach (type_time,type_date,type_code,AttachedFileName,AttachedFile,ShomareSabt) values (@type_time,@type_date,@type_code,@AttachedFileName,@AttachedFile,@ShomareSabt)";
            Cmd.ExecuteNonQuery();

            // Follows the ATFI pattern: three required columns form the key added next.
            // Payro_SabtDate is also required, while CHANGE and TEXT_SHAPE are optional.
            Cmd.CommandText = "CREATE TABLE [dbo].[PAYRO] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[SHOM_PAYR] [nvarchar] (25) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[DATE_PAYR] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[PAYRO_ShomSabt] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[CHANGE] [bit] NULL , " + Environment.NewLine + "[Payro_SabtDate] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[TEXT_SHAPE] [varchar] (1) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[PAYRO] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_PAYRO] PRIMARY KEY  CLUSTERED \t([SHOM_SABT],[SHOM_PAYR],[DATE_PAYR]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // The keyless companion of PAYRO that also carries the type triple.
            // POASP_CreateLetter_DeleteAll, POASP_SabteSadere_DeleteAll and
            // POASP_DabirAdi_DeleteAll all clear it.
            Cmd.CommandText = "CREATE TABLE [dbo].[PAYRO1] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[SHOM_PAYR] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[DATE_PAYR] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TYPE_TIME] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TYPE_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TYPE_CODE] [int] NULL , " + Environment.NewLine + "[CHANGE] [bit] NULL , " + Environment.NewLine + "[TEXT_SHAPE] [varchar] (1) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // POASP_ErjaeNameVarede writes one row here per recipient when a follow-up date is
            // given. SerialNo is tinyint (0 to 255), so a serial above 255 fails that insert,
            // which rolls back the whole referral with -100. Visited defaults to 0.
            Cmd.CommandText = "CREATE TABLE [dbo].[PaygiriInput] ( " + Environment.NewLine + "[Code] [int] NOT NULL , " + Environment.NewLine + "[ToUser] [int] NOT NULL , " + Environment.NewLine + "[NoeNameh] [tinyint] NULL , " + Environment.NewLine + "[Girande] [int] NOT NULL , " + Environment.NewLine + "[TarPaygir] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[ShomSabt] [nvarchar] (20) COLLATE Arabic_CI_AS NOT NULL , " + Environment.NewLine + "[Dakheli] [varchar] (1) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Text_Shape] [varchar] (1) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Visited] [bit] NOT NULL DEFAULT '0' , " + Environment.NewLine + "[SerialNo] [tinyint] NOT NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[PaygiriInput] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_PaygiriInput] PRIMARY KEY  CLUSTERED \t([Code],[Girande],[ShomSabt],[SerialNo]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Holds the growing referral text for each (SHOM_SABT, GIRANDE, SerialNo). ID is the
            // only key, so nothing in the table keeps that triple unique. POASP_ErjaeNameVarede
            // reads the text at @CurrentSerial, appends the new step, and writes the result at the
            // recipient's serial.
            Cmd.CommandText = "CREATE TABLE [dbo].[SharhErjaIn] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[GIRANDE] [int] NULL , " + Environment.NewLine + "[SerialNo] [int] NULL , " + Environment.NewLine + "[Sharh] [ntext] COLLATE Arabic_CI_AS NULL,  " + Environment.NewLine + "[ID] [bigint] IDENTITY  primary key  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Holds one row per referral step. POASP_ErjaeNameVarede writes each with Type 2 and
            // ToDate and ToTime set to '0'. Those two are filled in when the recipient passes the
            // item on, through the procedure's UPDATE on USER_CODE2. SerialNo is the only required
            // column.
            Cmd.CommandText = "CREATE TABLE [dbo].[SharhErjaInput] ( " + Environment.NewLine +
                "[Shom_sabt] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[User_Code] [int] NULL , " + Environment.NewLine +
                "[User_Code2] [int] NULL , " + Environment.NewLine +
                "[dDate] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[tTime] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[ToDate] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[ToTime] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[Type] [tinyint] NULL , " + Environment.NewLine +
                "[Dscr] [nvarchar] (4000) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[dPeyGiri] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine +
                "[AzUser_Code] [int] NULL , " + Environment.NewLine +
                "[Dakheli] [bit] NULL , " + Environment.NewLine +
                "[Girande] [int] NULL , " + Environment.NewLine +
                "[SerialNo] [int] NOT NULL  " + Environment.NewLine +
                ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Referral notes for outgoing items, linked to OUTPUT through type_date, type_time and
            // type_code, with no key.
            Cmd.CommandText = "CREATE TABLE [dbo].[SharhErjaOutput] ( " + Environment.NewLine + "[type_date] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_time] [nvarchar] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[type_code] [int] NULL , " + Environment.NewLine + "[user_code1] [int] NULL , " + Environment.NewLine + "[user_code2] [int] NULL , " + Environment.NewLine + "[sharherja] [nvarchar] (200) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[noErja] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[dateErja] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[timeErja] [nvarchar] (8) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // A code/text lookup keyed by a tinyint code (0 to 255). It is seeded at the end of
            // this method with codes 0 to 4, and code 0 has empty text.
            Cmd.CommandText = "CREATE TABLE [dbo].[TypeMail] ( " + Environment.NewLine + "[Code] [tinyint] NOT NULL PRIMARY KEY , " + Environment.NewLine + "[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Each user has their own codes, so the key added next is (CodeUser, Code) and
            // different users may reuse the same Code.
            Cmd.CommandText = "CREATE TABLE [dbo].[TypeOfBaygani] ( " + Environment.NewLine + "[CodeUser] [int] NOT NULL , " + Environment.NewLine + "[Code] [int] NOT NULL , " + Environment.NewLine + "[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[TypeOfBaygani] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_TypeOfBaygani] PRIMARY KEY  CLUSTERED \t([CodeUser],[Code]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Texts stored per user, with no key, so the same text can appear more than once for
            // one user.
            Cmd.CommandText = "CREATE TABLE [dbo].[TypeOfDscr] ( " + Environment.NewLine + "[DSCR] [nvarchar] (150) COLLATE Arabic_CI_AS NOT  NULL , " + Environment.NewLine + "[User_Code] [int] NOT NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Keyed by a tinyint code like the other lookups, but this method adds no rows to it.
            Cmd.CommandText = "CREATE TABLE [dbo].[TypePay] ( " + Environment.NewLine + "[code] [tinyint] NOT NULL PRIMARY KEY, " + Environment.NewLine + "[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Seeded at the end of this method with codes 0 to 4.
            Cmd.CommandText = "CREATE TABLE [dbo].[TypeWrite] ( " + Environment.NewLine + "[Code] [tinyint] NOT NULL PRIMARY KEY, " + Environment.NewLine + "[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Serial is the primary key and is supplied by the caller; Paper holds the image.
            Cmd.CommandText = "CREATE TABLE [dbo].[UserPaper] ( " + Environment.NewLine + "[Dscr] [nvarchar] (60) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Serial] [int]  NOT NULL PRIMARY KEY, " + Environment.NewLine + "[Paper] [image] NULL , " + Environment.NewLine + "[Onvan] [nvarchar] (30) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Keeps per-user date-time values as text with no key, so a user may end up with
            // several rows.
            Cmd.CommandText = "CREATE TABLE [dbo].[UserSummary] ( " + Environment.NewLine + "[USER_CODE] [int] NULL , " + Environment.NewLine + "[INP_CART_DATE_TIME] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[OUT_CART_DATE_TIME] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[MSG_CART_DATE_TIME] [nvarchar] (20) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[PAYGIRI_CART_DATE] [nvarchar] (10) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Fixed-length char columns are padded with blanks, so a shorter IP address or name
            // reads back with trailing spaces.
            Cmd.CommandText = "CREATE TABLE [dbo].[UserTime] ( " + Environment.NewLine + "[Code] [int] NULL , " + Environment.NewLine + "[IPAdd] [char] (15) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[FULL_NAME] [char] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Time_In] [char] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Time_Out] [char] (8) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Total_Time] [nvarchar] (50) COLLATE Arabic_CI_AS NULL " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // A keyless log in which each row marks its event type with bit columns and records
            // the date and time as text.
            Cmd.CommandText = "CREATE TABLE [dbo].[User_Log] ( " + Environment.NewLine + "[User_Code] [int] NULL , " + Environment.NewLine + "[IPAdd] [nvarchar] (15) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[PortNo] [varchar] (4) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[VisitedPage] [int] NULL , " + Environment.NewLine + "[User_In] [bit] NULL , " + Environment.NewLine + "[User_Out] [bit] NULL , " + Environment.NewLine + "[UserAdd] [bit] NULL , " + Environment.NewLine + "[UserDel] [bit] NULL , " + Environment.NewLine + "[UserChng] [bit] NULL , " + Environment.NewLine + "[DateReg] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[TimeReg] [nvarchar] (8) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // class_code is nvarchar(12), the same width as OUTPUT.CLASS_COD.
            Cmd.CommandText = "CREATE TABLE [dbo].[j_clasman] ( " + Environment.NewLine + "[class_code] [nvarchar] (12) COLLATE Arabic_CI_AS NOT NULL PRIMARY KEY, " + Environment.NewLine + "[class_name] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Recipients of an outgoing item, linked through the type triple or shom_sabt.
            // j_girandeID is the IDENTITY key, so one item can have any number of recipient rows,
            // and the DeleteAll procedures clear them together.
            Cmd.CommandText = "CREATE TABLE [dbo].[j_girande] ( " +
                              Environment.NewLine + "[shom_sabt] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " +
                              Environment.NewLine + "[type_time] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " +
                              Environment.NewLine + "[type_date] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " +
                              Environment.NewLine + "[type_code] [int] NULL , " +
                              Environment.NewLine + "[girande] [int] NULL , " +
                              Environment.NewLine + "[GirandeAshkhas] [nvarchar] (150) COLLATE Arabic_CI_AS NULL,  " +
                              Environment.NewLine + "[Roonevesht] [bit] NOT NULL DEFAULT '0', " +
                              Environment.NewLine + "[Dakheli] [bit] NOT NULL DEFAULT '0', " +
                              Environment.NewLine + "[j_girandeID] [bigint] IDENTITY  primary key  " +
                              Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // The user table, keyed by Code. POASP_ErjaeNameVarede reads Full_Name from here for
            // each recipient. That procedure was created before this table because SQL Server
            // resolves table names in a procedure when it runs, not when it is created. Defaults:
            // ReportFormat 'DOC', Sex 1, Status 0, IsDefaultUserCode 0, UserTheme 'DefaultTheme'.
            Cmd.CommandText = "CREATE TABLE [dbo].[j_karbar] ( " + Environment.NewLine
                + "[Code] [int] NOT NULL PRIMARY KEY , " + Environment.NewLine
                + "[Vahed] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Name] [nvarchar] (70) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Full_Name] [nvarchar] (70) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Dakheli_Name] [nvarchar] (70) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[PassWord] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Emza] [nvarchar] (70) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[ZirEmza] [nvarchar] (70) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Unit_Code] [nvarchar] (10) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[Acc_right] [tinyint] NULL , " + Environment.NewLine + "[LimitAccess] [nvarchar] (30) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine
                + "[EmzaImg] [image] NULL , " + Environment.NewLine + "[datestart] [nvarchar] (10) COLLATE Arabic_CI_AS NULL default '' , " + Environment.NewLine + "[Address] [nvarchar] (150) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Tel] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Email] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[ReplacementCode] [int] NULL , " + Environment.NewLine + "[ReportFormat] [char] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT 'DOC',  " + Environment.NewLine + "[Sex] [tinyint] NOT NULL DEFAULT '1' ,  " + Environment.NewLine + "[Status] [bit] NOT NULL DEFAULT '0' ,  " + Environment.NewLine + "[UserSoundPath] [nvarchar] (100) COLLATE Arabic_CI_AS  DEFAULT '',  " + Environment.NewLine + "[IsDefaultUserCode] [bit] NOT NULL DEFAULT '0' ,  " + Environment.NewLine + "[UserTheme] [nvarchar] (50) COLLATE Arabic_CI_AS  DEFAULT 'DefaultTheme'  " + Environment.NewLine + ") ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // code is the primary key and is supplied by the caller; every other column is
            // optional.
            Cmd.CommandText = "CREATE TABLE [dbo].[j_sazman] ( " + Environment.NewLine + "[code] [int] NOT NULL PRIMARY KEY, " + Environment.NewLine + "[sazman] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[address] [nvarchar] (200) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[tell] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[fax] [nvarchar] (40) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[Email] [nvarchar] (50) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[IPADD] [char] (15) COLLATE Arabic_CI_AS NULL , " + Environment.NewLine + "[password] [nvarchar] (50) COLLATE Arabic_CI_AS NULL " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // None of the three document-category tables has a key, so duplicate rows are accepted
            // in each.
            Cmd.CommandText = "CREATE TABLE [dbo].[DocumentsCategory] ( " + Environment.NewLine + "[CategoryCode] [int] NOT NULL , " + Environment.NewLine + "[CategoryName] [nvarchar] (150) COLLATE Arabic_CI_AS NULL " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            Cmd.CommandText = "CREATE TABLE [dbo].[DocumentsCategoryPermission] ( " + Environment.NewLine + "[DocumentsCategoryPermissionID] [int] NULL , " + Environment.NewLine + "[UserCode] [int] NULL , " + Environment.NewLine + "[CategoryCode] [int] NULL " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            Cmd.CommandText = "CREATE TABLE [dbo].[DocumentsCategoryInfo] ( " + Environment.NewLine
                + "[ShomareSabt] [int] NOT NULL , " + Environment.NewLine
                + "[Girande] [int]  NULL , " + Environment.NewLine
                + "[SerialNo] [int]  NULL , " + Environment.NewLine
                + "[TypeCode] [int]  NULL , " + Environment.NewLine
                + "[TypeDate] [nvarchar] (10) COLLATE Arabic_CI_AS NULL,  " + Environment.NewLine
                + "[TypeTime] [nvarchar] (8) COLLATE Arabic_CI_AS NULL,  " + Environment.NewLine
                + "[InOut] [tinyint]  NULL , " + Environment.NewLine
                + "[CategoryCode] [int]  NULL , " + Environment.NewLine
                + "[UserCode] [int] NULL " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Serial is an IDENTITY primary key, so the same user and number can appear on several
            // rows.
            Cmd.CommandText = "CREATE TABLE [dbo].[RooneveshteSadere] ( " + Environment.NewLine
                + "[Serial] [bigint]   NOT NULL IDENTITY  PRIMARY KEY , " + Environment.NewLine
                + "[UserCode] [int] NULL , " + Environment.NewLine
                + "[ShomareSabt] [int] NULL ,  " + Environment.NewLine
                + "[Archive] [bit] NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // The bigint primary key lets each number be registered only once, and SabtDate
            // defaults to empty text.
            Cmd.CommandText = " CREATE TABLE [dbo].[shomSabtInput] ( " + Environment.NewLine + "[ShomSabt] [bigint] NOT  NULL  PRIMARY KEY,  " + Environment.NewLine + "[SabtDate] [varchar] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT ''  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Unlike shomSabtInput, Code here is a nullable float with no key.
            Cmd.CommandText = "CREATE TABLE [dbo].[shomSabtOutPut] ( " + Environment.NewLine + "[Code] [float] NULL,  " + Environment.NewLine + "[SabtDate] [varchar] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT ''  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            Cmd.CommandText = "CREATE TABLE [dbo].[typeSend] ( " + Environment.NewLine + "[code] [tinyint] NOT NULL PRIMARY KEY, " + Environment.NewLine + "[send] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Has no key and is seeded below with codes 0 to 3.
            Cmd.CommandText = "CREATE TABLE [dbo].[vazname] ( " + Environment.NewLine + "[Code] [tinyint] NULL , " + Environment.NewLine + "[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Follow-up messages; the key added next makes (MsgCode, FromUserCode, ToUserCode)
            // unique.
            Cmd.CommandText = "CREATE TABLE [dbo].[PaygiriMsg] ( " +
                              Environment.NewLine + "[MsgCode] [int] NOT NULL , " +
                              Environment.NewLine + "[FromUserCode] [int] NOT NULL,  " +
                              Environment.NewLine + "[ToUserCode] [int] NOT NULL,  " +
                              Environment.NewLine + "[TarPaygiri] [nvarchar] (10) COLLATE Arabic_CI_AS NULL,  " +
                              Environment.NewLine + "[Visited] [bit]  NULL  " +
                              Environment.NewLine + ") ON [PRIMARY]";

            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[PaygiriMsg] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_PaygiriMsg] PRIMARY KEY  CLUSTERED \t([MsgCode],[FromUserCode],[ToUserCode]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // Referral text per message, with one row per sender and receiver pair, enforced by
            // the key added next.
            Cmd.CommandText = "CREATE TABLE [dbo].[SharhErjaMsg] ( " + Environment.NewLine + "[MsgCode] [int] NOT NULL , " + Environment.NewLine + "[FromUserCode] [int] NOT NULL,  " + Environment.NewLine + "[ToUserCode] [int] NOT  NULL,  " + Environment.NewLine + "[Sharh] [ntext]  NULL  " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[SharhErjaMsg] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_SharhErjaMsg] PRIMARY KEY  CLUSTERED \t([MsgCode],[FromUserCode],[ToUserCode]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();
            // UsersCode defaults to '-1' when an insert leaves it out, and DownloadsID numbers
            // each row.
            Cmd.CommandText = "CREATE TABLE [dbo].[DownLoads] ( " +
            Environment.NewLine + "[Title] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " +
            Environment.NewLine + "[FileName] [nvarchar] (100) COLLATE Arabic_CI_AS NULL , " +
            Environment.NewLine + "[UsersCode] [nvarchar] (3000) COLLATE Arabic_CI_AS NOT NULL DEFAULT '-1' , " +
            Environment.NewLine + "[DownloadsID] [bigint] IDENTITY  primary key  " +
            Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();

            // Every column has a default, so an insert may supply only some of them. SerialNo is
            // tinyint, and the key added next is (SerialNo, Type_Code, Type_Date, Type_Time).
            Cmd.CommandText = "CREATE TABLE [dbo].[ParafTable] ( " + Environment.NewLine + "[SHOM_SABT] [nvarchar] (25) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0' , " + Environment.NewLine + "[SerialNo] [tinyint] NOT NULL DEFAULT 0, " + Environment.NewLine + "[SignerCode] [int] NOT NULL DEFAULT 0, " + Environment.NewLine + "[SignDate] [Nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0', " + Environment.NewLine + "[SignTime] [Nvarchar] (8) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0', " + Environment.NewLine + "[Sign] [bit] NOT NULL DEFAULT 0, " + Environment.NewLine + "[Type_Code] [int] NOT NULL DEFAULT 0, " + Environment.NewLine + "[Type_Date] [Nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0', " + Environment.NewLine + "[Type_Time] [Nvarchar] (8) COLLATE Arabic_CI_AS NOT NULL DEFAULT '0' " + Environment.NewLine + ") ON [PRIMARY]";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "ALTER TABLE [dbo].[ParafTable] WITH NOCHECK ADD  " + Environment.NewLine + "CONSTRAINT [PK_ParafTable] PRIMARY KEY  CLUSTERED \t([SerialNo],[Type_Code],[Type_Date],[Type_Time]) ON [PRIMARY] ";
            Cmd.ExecuteNonQuery();

            // @a1 is varchar(20) and is compared with the int Code column, so SQL Server converts
            // the text to int. Text that is not a number makes the update fail.
            Cmd.CommandText = "CREATE PROCEDURE sp_EmailBox @a1 varchar(20), @b1 image" + Environment.NewLine + " AS  update EmailBox set  ImgName=@b1 where code=@a1 ";
            Cmd.ExecuteNonQuery();

            // Inserts one attachment row; AttachID is generated by the table.
            Cmd.CommandText = "CREATE PROCEDURE sp_EmailFiles @Code int, " + Environment.NewLine + "@FileName nvarchar(50), @ImgName image " + Environment.NewLine + " AS  insert into EmailBoxFiles (Code,FileName,Fileimage) values (@code ,@FileName,@imgName) ";
            Cmd.ExecuteNonQuery();

            // sp_FileInput and sp_FilePay insert the same four columns into FileInput and differ
            // only in their parameter types.
            Cmd.CommandText = "CREATE PROCEDURE sp_FileInput @shom_sabt varchar(20)," + Environment.NewLine + "@Serial varchar(10),@FileName varchar(50), @ImgName image " + Environment.NewLine + " AS insert into FileInput (shomsabt,Serial,FileName,fileimage) values (@shom_sabt ,@Serial,@FileName,@imgName)";
            Cmd.ExecuteNonQuery();

            Cmd.CommandText = "CREATE PROCEDURE sp_FilePay" + Environment.NewLine + "@shom_sabt varchar(20),@serial varchar(2),@fileName varchar(50), @fileimage image" + Environment.NewLine + " AS insert into FileInput (shomsabt,serial,filename,fileimage) values (@shom_sabt,@serial,@fileName,@fileimage)";
            Cmd.ExecuteNonQuery();

            // Removes one recipient's rows for an item from Input, SharhErjaInput and SharhErjaIn,
            // matching on the trimmed registration number. The three deletes are not wrapped in a
            // transaction, so each takes effect on its own.
            Cmd.CommandText = "CREATE PROCEDURE  [dbo].[POASP_DeleteGirandeVarede]  @ShomareSabteVarede nvarchar(20), @GirandeVarede int "
            + Environment.NewLine + " AS   DELETE FROM [INPUT] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede AND Girande = @GirandeVarede "
            + Environment.NewLine + " DELETE FROM [SharhErjaInput] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede AND Girande = @GirandeVarede "
            + Environment.NewLine + " DELETE FROM [SharhErjaIn] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede AND Girande = @GirandeVarede";
            Cmd.ExecuteNonQuery();

            // Inserts one file row into MailInput; MailInputID is generated by the table.
            Cmd.CommandText = "CREATE PROCEDURE sp_MailInput @shom_sabt nvarchar(20),@FileName nvarchar(50), @ImgName image " + Environment.NewLine + " AS  insert into MailInput (shom_sabt,FileName,ImgName) values (@shom_sabt" + Environment.NewLine + ",@FileName,@imgName)";
            Cmd.ExecuteNonQuery();

            // Replaces the number and content of the Matn rows matching the type triple. Serial
            // and TextShape stay as they are.
            Cmd.CommandText = "CREATE PROCEDURE sp_UpdateMatn @Shom_Sabt nvarchar(14),@type_code int,@type_time nvarchar(8),@type_date nvarchar(10), @matn image  AS " + Environment.NewLine + "update matn set Shom_Sabt=@Shom_Sabt, Matn=@Matn where type_time=@type_time and type_date=@type_date and type_code=@type_code";
            Cmd.ExecuteNonQuery();

            // Inserts one Matn row, Serial included. A second row with a Serial that is already
            // present fails whenever PK_Matn was created.
            Cmd.CommandText = " CREATE PROCEDURE sp_matn " + Environment.NewLine + "@Serial  int,@type_code float,@type_time nvarchar(10),@type_date nvarchar(10), @matn image,@shom_sabt nvarchar(14), @TextShape varchar(1)" + Environment.NewLine + " AS  insert into matn (Serial,type_time,type_date,type_code,matn,shom_sabt, TextShape)" + Environment.NewLine + "values (@Serial ,@type_time,@type_date,@type_code,@matn,@shom_sabt, @TextShape)";
            Cmd.ExecuteNonQuery();

            // Deletes one outgoing item by its type triple from six tables: J_GIRANDE, atfi1,
            // payro1, matn, output and ParafTable.
            Cmd.CommandText = "CREATE PROCEDURE  [POASP_CreateLetter_DeleteAll]  @type_time nvarchar(8),@type_date nvarchar(10), @type_code int "
                + Environment.NewLine + "AS   DELETE FROM [J_GIRANDE] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [atfi1] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [payro1] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [matn] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [output] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [ParafTable] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code";
            Cmd.ExecuteNonQuery();

                // Clears the same triple from only three tables, J_GIRANDE, atfi1 and payro1,
                // leaving matn, output and ParafTable rows in place.
                Cmd.CommandText = "CREATE PROCEDURE  [POASP_SabteSadere_DeleteAll]  @type_time nvarchar(8),@type_date nvarchar(10), @type_code int "
                + Environment.NewLine + "AS   DELETE FROM [J_GIRANDE] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [atfi1] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code "
                + Environment.NewLine + "     DELETE FROM [payro1] WHERE TYPE_TIME=@type_time AND TYPE_DATE=@type_date AND TYPE_CODE=@type_code ";
                Cmd.ExecuteNonQuery();

            // Deletes by the trimmed registration number rather than the type triple, across six
            // tables including FileOutputAttach. There the int ShomareSabt is trimmed as text and
            // compared with the parameter.
            Cmd.CommandText = "CREATE PROCEDURE  [POASP_DabirAdi_DeleteAll]  @ShomareSabteSadere nvarchar(25) "
                        + Environment.NewLine + "AS   DELETE FROM [J_GIRANDE] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteSadere  "
                        + Environment.NewLine + "     DELETE FROM [Atfi1] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteSadere  "
                        + Environment.NewLine + "     DELETE FROM [Payro1] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteSadere "
                        + Environment.NewLine + "     DELETE FROM [Output] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteSadere "
                        + Environment.NewLine + "     DELETE FROM [Matn] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteSadere  "
                        + Environment.NewLine + "     DELETE FROM [FileOutputAttach] WHERE ltrim(rtrim(ShomareSabt))=@ShomareSabteSadere  ";
            Cmd.ExecuteNonQuery();

            // Clears one incoming item's rows from ATFI, Payro and MailInput, matching on the
            // trimmed registration number.
            Cmd.CommandText = "CREATE PROCEDURE  [POASP_DeleteAtfiPayroMailInput]  @ShomareSabteVarede nvarchar(20) "
            + Environment.NewLine + "AS   DELETE FROM [ATFI] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede  "
            + Environment.NewLine + "     DELETE FROM [Payro] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede "
            + Environment.NewLine + "     DELETE FROM [MailInput] WHERE ltrim(rtrim(SHOM_SABT))=@ShomareSabteVarede ";
            Cmd.ExecuteNonQuery();

            // Turns a comma-separated list into a table of ints. Each item is emitted only when a
            // comma follows it, and the list is then cut after that comma. Trace "12,30,": the
            // comma at 3 yields 12 and leaves "30,"; the comma at 3 yields 30 and leaves ""; no
            // comma, so it stops. For "12,30" only 12 is returned. An item that is not a number
            // fails the conversion to int.
            Cmd.CommandText = "  CREATE FUNCTION [dbo].[ParseIndices]  " + Environment.NewLine + " ( " + Environment.NewLine +
            "     -- Add the parameters for the function here " + Environment.NewLine +
            "     @Param nvarchar(MAX) " + Environment.NewLine +
            " ) " + Environment.NewLine +
            " RETURNS  " + Environment.NewLine +
            " @ResultSet TABLE  " + Environment.NewLine +
            " ( " + Environment.NewLine +
            "     _Index int " + Environment.NewLine +
            " ) " + Environment.NewLine +
            " AS " + Environment.NewLine +
            " BEGIN " + Environment.NewLine +
            "     DECLARE @Index int; " + Environment.NewLine +
            "     SET @Index = CHARINDEX(',', @Param); " + Environment.NewLine +
            "     WHILE (@Index > 0) " + Environment.NewLine +
            "     BEGIN " + Environment.NewLine +
            "         INSERT @ResultSet SELECT(SUBSTRING(@Param, 1, @Index-1)); " + Environment.NewLine +
            "         SET @Param = SUBSTRING(@Param, @Index+1, LEN(@Param)-@Index ); " + Environment.NewLine +
            "         SET @Index = CHARINDEX(',', @Param); " + Environment.NewLine +
            "     END " + Environment.NewLine +
            "     RETURN  " + Environment.NewLine +
            " END";
            Cmd.ExecuteNonQuery();

            // Seeds VazName with codes 0 to 3, where code 0 has empty text. The delete leaves the
            // table empty first, since vazname has no key to stop duplicates.
            Cmd.CommandText = "delete  VazName ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO VazName (CODE,Dscr) VALUES(0,'')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO VazName (CODE,Dscr) VALUES(1,'در دست اقدام')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO VazName (CODE,Dscr) VALUES(2,'بايگاني گرديد')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO VazName (CODE,Dscr) VALUES(3,'پاسخ داده شد')  ";
            Cmd.ExecuteNonQuery();

            // Seeds TypeWrite with codes 0 to 4, where code 0 has empty text; its primary key
            // rejects a repeated code.
            Cmd.CommandText = "delete  TypeWrite";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeWrite (CODE,Dscr) VALUES(0,'')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeWrite (CODE,Dscr) VALUES(1,'ثابت')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeWrite (CODE,Dscr) VALUES(2,'عطفي')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeWrite (CODE,Dscr) VALUES(3,'پيروي')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeWrite (CODE,Dscr) VALUES(4,'عطفي وپيروي')  ";
            Cmd.ExecuteNonQuery();

            // Seeds TypeSend with codes 0 to 5, where code 0 has empty text. The Send column holds
            // each code's text.
            Cmd.CommandText = "delete  TypeSend";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(0,'')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(1,'عادي')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(2,'پست')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(3,'فکس')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(4,'ايميل')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeSend (CODE,Send) VALUES(5,'ECE' )  ";
            Cmd.ExecuteNonQuery();

            // Seeds TypeMail with codes 0 to 4, where code 0 has empty text. These inserts are the
            // last statements of the schema build.
            Cmd.CommandText = "delete  TypeMail";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeMail (CODE,Dscr) VALUES(0,'')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeMail (CODE,Dscr) VALUES(1,'عادي')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeMail (CODE,Dscr) VALUES(2,'فوري')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeMail (CODE,Dscr) VALUES(3,' خيلي فوري')  ";
            Cmd.ExecuteNonQuery();
            Cmd.CommandText = "INSERT INTO TypeMail (CODE,Dscr) VALUES(4,'آنی')  ";
            Cmd.ExecuteNonQuery();

            // Closing returns the connection to the pool. This line is reached only when every
            // statement above has succeeded.
            Conn.Close();
        }
    }
}
