/*
 * Represents files attached to a message in the EmailBoxFiles table. An instance either carries
 * one file to insert, through Code, FileName and FileImage, or holds all rows read for a message
 * code in dtMsgAttachedFiles. The parameterless constructor prepares an empty table with four
 * fixed columns. The code-and-connection constructor replaces that table with whatever columns the
 * query returns. Insert writes only the single-file fields.
 */
using System;
using System.Data;

using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
namespace Automation
{
   [Serializable]
    public class Msg_AttachedFiles 
    {
        /// <summary>
        /// Insert does not send AttachID. Only Code, FileName and FileImage are written.
        /// </summary>
        private long attachID;
        private int code;
        private string fileName;
        private byte[] fileImage;
        /// <summary>
        /// The table exposed as dtMsgAttachedFiles. It is null after the Msg constructor, which
        /// does not create it.
        /// </summary>
        private DataTable attachedFilesTable;

        #region Property

        public long AttachID
        {
            get { return this.attachID; }
            set { 
                this.attachID = value;
                    }
        }

        public int Code
        {
            get { return this.code; }
            set { 
                this.code = value;
                    }
        }

        public string FileName
        {
            get { return this.fileName; }
            set { 
                this.fileName = value;
                    }
        }

        public byte[] FileImage
        {
            get { return this.fileImage; }
            set
            {
                this.fileImage = value;
            }
        }

        //_ Has Data Property
        public  DataTable dtMsgAttachedFiles
        {
            get { return this.attachedFilesTable; }
            set { this.attachedFilesTable = value;
                    }
        }

        #endregion -Property

        //_ Constructor
        public Msg_AttachedFiles()
        {
            // Gives the in-memory table a fixed schema: AttachID as long, Code as int, FileName as
            // string and FileImage as a byte array.
            dtMsgAttachedFiles = new DataTable();
            dtMsgAttachedFiles.Columns.Add("AttachID", typeof(long));
            dtMsgAttachedFiles.Columns.Add("Code", typeof(int));
            dtMsgAttachedFiles.Columns.Add("FileName", typeof(string));
            dtMsgAttachedFiles.Columns.Add("FileImage", typeof(Byte[]));
        }


        //_ Constructor
        public Msg_AttachedFiles(Msg msg)
        {
            // Only the message code is copied. FileName and FileImage must still be set before
            // Insert.
            this.Code = msg.Code;
        }

        //_ Constructor
        public Msg_AttachedFiles(int Code, SqlConnection Conn, SqlTransaction trn)
        {
            // The integer Code is formatted into the query text. Every row for that message is
            // loaded into dtMsgAttachedFiles through GetData.
            string sqlCommand = string.Format("select * from EmailBoxFiles where Code= {0} ", Code.ToString());
            GetData(sqlCommand, Conn, trn);
        }

        /// <summary>
        /// Always starts from a new DataTable, so any earlier contents are discarded. Conn must be
        /// open, and trn is attached only when it is not null. The returned table is the same
        /// object stored in dtMsgAttachedFiles.
        /// </summary>
        private DataTable GetData(string commandText, SqlConnection Conn, SqlTransaction trn)
        {
            this.dtMsgAttachedFiles = new DataTable();
            using (SqlCommand sqlCmd = new SqlCommand(commandText))
            {
                sqlCmd.Connection = Conn;
                if (trn != null)
                    sqlCmd.Transaction = trn;
                using (SqlDataReader reader = sqlCmd.ExecuteReader())
                {
                    // DataTable.Load takes its columns from the reader, so the table's schema is
                    // that of the query result and not the fixed one from the parameterless
                    // constructor.
                    this.dtMsgAttachedFiles .Load(reader);
                      
                }
            }
            return this.dtMsgAttachedFiles ;
        }

        public void Insert(SqlConnection Conn, SqlTransaction trn)
        { 
            string sqlCommand = "INSERT INTO EmailBoxFiles (Code, FileName, FileImage) VALUES (@Code, @FileName, @FileImage)";
           
                using (SqlCommand sqlCmd = new SqlCommand(sqlCommand, Conn, trn))
                {
                    // The timeout is fixed at 15 seconds and cannot be changed by the caller.
                    sqlCmd.CommandTimeout = 15;
                    sqlCmd.Parameters.Add("@Code", SqlDbType.Int).Value = Code;
                    // A null FileName or FileImage leaves the parameter Value null, which
                    // SqlClient treats as not supplied. Storing NULL needs DBNull.Value instead.
                    sqlCmd.Parameters.Add("@FileName", SqlDbType.VarChar).Value = FileName;
                    sqlCmd.Parameters.Add("@FileImage", SqlDbType.Image).Value = FileImage;
                   
                    sqlCmd.ExecuteNonQuery();
                }
        }
    }
}
