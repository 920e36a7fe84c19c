/*
 * Stores and reads file attachments tied to an Output record in the FileOutputAttach table through
 * ADO.NET. An instance built from an Output copies that record's keys and gets an empty typed
 * table; the query constructors fill dtOutAttachedFiles through GetData instead and leave the key
 * fields at their defaults. Insert sends the property values to the POASP_FileOutputAttach stored
 * procedure, either on its own connection or inside a caller's transaction. The static Delete
 * removes one row by its id.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;

using System.Data.SqlClient;
using Telerik.Web.UI;


namespace Automation
{
    #region Class OutPut_Attached
    [global::System.Serializable]
    public class Output_AttachedFiles
    {

        #region Define Fields

        /// <summary>
        /// Column names shared by the schema built in the Output-based constructor and by any code
        /// reading rows from dtOutAttachedFiles.
        /// </summary>
        public const string fld_FileOutputAttachID = "FileOutputAttachID";
        public const string fld_ShomareSabt = "ShomareSabt";
        public const string fld_Type_Code = "Type_Code";
        public const string fld_Type_Date = "Type_Date";
        public const string fld_Type_Time = "Type_Time";
        public const string fld_AttachedFileName = "AttachedFileName";
        public const string fld_AttachedFile = "AttachedFile";


        private int shomareSabt;
        private int type_Code;
        private string type_Date;
        private string type_Time;
        private string attachedFileName;
        private byte[] attachedFile;
        #endregion

        #region Define Lists,DataSet

        /// <summary>
        /// Row identity used with Delete; no constructor here sets it.
        /// </summary>
        private long fileOutputAttachID;

        private List<Output_AttachedFiles> outAttachedCollection;
        private DataTable outAttachedFilesTable;
        #endregion
        #region Define Properties
        public long FileOutputAttachID
        {
            get { return fileOutputAttachID; }
            set { fileOutputAttachID = value; }
        }

        public int ShomareSabt
        {
            get { return shomareSabt; }
            set { shomareSabt = value; }
        }
        public int Type_Code
        {
            get { return type_Code; }
            set { type_Code = value; }
        }
        public string Type_Date
        {
            get { return type_Date; }
            set { type_Date = value; }
        }
        public string Type_Time
        {
            get { return type_Time; }
            set { type_Time = value; }
        }
        public string AttachedFileName
        {
            get { return attachedFileName; }
            set { attachedFileName = value; }
        }
        public byte[] AttachedFile
        {
            get { return attachedFile; }
            set { attachedFile = value; }
        }
        public List<Output_AttachedFiles> OutAttachedCollection
        {
            get { return outAttachedCollection; }
            set { outAttachedCollection = value; }
        }
        public DataTable dtOutAttachedFiles
        {
            get { return outAttachedFilesTable; }
            set { outAttachedFilesTable = value; }
        }
        #endregion
        #region Output_AttachedFiles -- Constructors

        /// <summary>
        /// When OutP is null the key fields stay at 0 and null. The registration number goes
        /// through GlUtils.Cnv2Int before it is stored.
        /// </summary>
        public Output_AttachedFiles(Output OutP)
        {
            if (OutP != null)
            {
                shomareSabt = GlUtils.Cnv2Int(OutP.SHOM_SABT);
                type_Code = OutP.TYPE_CODE;
                type_Date = OutP.TYPE_DATE;
                type_Time = OutP.TYPE_TIME;
            }
            // The table starts empty with seven typed columns named by the fld_ constants, so
            // callers can add rows that match this schema.
            dtOutAttachedFiles = new DataTable();
            dtOutAttachedFiles.Columns.Add(fld_ShomareSabt, typeof(int));
            dtOutAttachedFiles.Columns.Add(fld_Type_Code, typeof(int));
            dtOutAttachedFiles.Columns.Add(fld_Type_Date, typeof(string));
            dtOutAttachedFiles.Columns.Add(fld_Type_Time, typeof(string));
            dtOutAttachedFiles.Columns.Add(fld_FileOutputAttachID, typeof(long));
            dtOutAttachedFiles.Columns.Add(fld_AttachedFileName, typeof(string));
            dtOutAttachedFiles.Columns.Add(fld_AttachedFile, typeof(byte[]));
        }

        /// <summary>
        /// The stored ShomareSabt is trimmed in SQL, so padded values still match, but the
        /// parameter is not trimmed. A null ShomSabt throws on ToString before any query runs.
        /// </summary>
        public Output_AttachedFiles(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            string commandText = "select * from FileOutputAttach where ltrim(rtrim(ShomareSabt))=@ShomSabt ";
            GetData(commandText, Conn, trn, new SqlParameter("@ShomSabt", ShomSabt.ToString()));
        }
        /// <summary>
        /// A null date or time is sent as an empty string. Those rows then match only empty stored
        /// values instead of causing an exception.
        /// </summary>
        public Output_AttachedFiles(int TypeCode, string TypeDate, string TypeTime, SqlConnection Conn, SqlTransaction trn)
        {
            string commandText = "select * from FileOutputAttach where Type_Code=@TypeCode AND Type_Date=@TypeDate AND Type_Time=@TypeTime";
            GetData(commandText, Conn, trn,
                new SqlParameter("@TypeCode", TypeCode.ToString()),
                new SqlParameter("@TypeDate", TypeDate ?? string.Empty),
                new SqlParameter("@TypeTime", TypeTime ?? string.Empty));
        }

        /// <summary>
        /// Each call replaces dtOutAttachedFiles, so the columns come from the result set (every
        /// column of FileOutputAttach) rather than the fixed schema above. Conn must already be
        /// open. The reader is disposed before returning, which leaves the connection free for
        /// later commands in the same transaction.
        /// </summary>
        DataTable GetData(string commandText, SqlConnection Conn, SqlTransaction trn, params SqlParameter[] parameters)
        {
            dtOutAttachedFiles = new DataTable();
            using (SqlCommand CmdSel = new SqlCommand(commandText))
            {
                CmdSel.Connection = Conn;
                // When Conn has an active transaction, SqlCommand requires it to be assigned here;
                // without it ExecuteReader throws InvalidOperationException.
                if (trn != null) CmdSel.Transaction = trn;
                if (parameters != null) CmdSel.Parameters.AddRange(parameters);
                using (SqlDataReader reader = CmdSel.ExecuteReader())
                {
                    dtOutAttachedFiles.Load(reader);
                }
            }
            return dtOutAttachedFiles;
        }
        #endregion Output_AttachedFiles -- Constructors

        #region Methods


        /// <summary>
        /// Opens and disposes its own connection, so the insert commits on its own, apart from any
        /// transaction the caller holds. FileOutputAttachID is not sent, and nothing the procedure
        /// produces is read back.
        /// </summary>
        public void Insert(string ConnStr)
        {

            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();


                using (SqlCommand cmd = new SqlCommand("POASP_FileOutputAttach", conn))
                {
                    // Seconds. The same limit is used in the transactional overload below.
                    cmd.CommandTimeout = 15;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add("@ShomareSabt", SqlDbType.Int).Value = ShomareSabt;
                    cmd.Parameters.Add("@AttachedFileName", SqlDbType.NVarChar).Value = AttachedFileName;
                    // Image carries the raw bytes of the file.
                    cmd.Parameters.Add("@AttachedFile", SqlDbType.Image).Value = AttachedFile;
                    cmd.Parameters.Add("@type_code", SqlDbType.Int).Value = Type_Code;
                    cmd.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = Type_Date;
                    cmd.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = type_Time;

                    cmd.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Same parameters as the overload above, but the command joins the caller's connection and
        /// transaction, so Conn must be open and a rollback by the caller undoes the insert.
        /// </summary>
        public void Insert(SqlConnection Conn, SqlTransaction trn)
        {


            using (SqlCommand cmd = new SqlCommand("POASP_FileOutputAttach", Conn, trn))
            {
                cmd.CommandTimeout = 15;
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.Add("@ShomareSabt", SqlDbType.Int).Value = ShomareSabt;
                cmd.Parameters.Add("@AttachedFileName", SqlDbType.NVarChar).Value = AttachedFileName;
                cmd.Parameters.Add("@AttachedFile", SqlDbType.Image).Value = AttachedFile;
                cmd.Parameters.Add("@type_code", SqlDbType.Int).Value = Type_Code;
                cmd.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = Type_Date;
                cmd.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = type_Time;

                cmd.ExecuteNonQuery();
            }
        }
        #endregion

        #region Methods -- Delete

        /// <summary>
        /// Needs no instance. Because the id is a long, only digits and a minus sign can reach the
        /// SQL text. For example, 42 becomes "DELETE FROM FileOutputAttach WHERE
        /// FileOutputAttachID= 42".
        /// </summary>
        public static void Delete(long FileOutputAttachID, SqlConnection Conn, SqlTransaction trn)
        {

            string comText = string.Format("DELETE FROM FileOutputAttach WHERE FileOutputAttachID= {0}", FileOutputAttachID.ToString());
            GlUtils.ExecuteNonQuery(Conn, comText, trn, 15);

        }
        #endregion
    }



    #endregion
}
