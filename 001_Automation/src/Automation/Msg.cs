/*
 * Loads, stores and flags internal messages in EmailBox. The reading constructor fills the fields
 * from the row with a given MsgID and, when asked, also loads the files shared by Code and the
 * receiver's note. Insert writes a new row stamped with the current user and today's date, then
 * inserts the note, all inside the caller's transaction. SetVisited and DoArchive each change one
 * flag of the loaded row through the shared private Update, which runs on a connection without a
 * transaction.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// An internal message (table EmailBox): one row per receiver, all rows of one sending sharing
    /// Code; its files are Msg_AttachedFiles (by Code), its note per receiver Msg_SharhErja.
    /// </summary>
    [Serializable]
    public class Msg
    {
        public int Code { get; set; }
        public long MsgID { get; set; }
        public int From_Code { get; set; }
        public int User_Code { get; set; }
        public string Subject { get; set; }
        public string Message { get; set; }
        public bool ReadMess { get; set; }
        public string dDate { get; set; }
        public string tTime { get; set; }
        public Msg_AttachedFiles MsgAttachedFiles { get; set; }
        public Msg_SharhErja msgSharhErja { get; set; }

        /// <summary>A new message: no files, an empty note.</summary>
        public Msg()
        {
            MsgAttachedFiles = new Msg_AttachedFiles();
            msgSharhErja = new Msg_SharhErja();
        }

        /// <summary>Reads the row MsgID, with its files and note when withDependencies.</summary>
        public Msg(long msgID, SqlConnection conn, SqlTransaction trn, bool withDependencies)
        {
            using (SqlCommand cmd = new SqlCommand("select * from EmailBox where MsgID = @MsgID", conn, trn))
            {
                cmd.Parameters.AddWithValue("@MsgID", msgID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // A missing MsgID throws an exception instead of leaving an empty message.
                    if (!reader.Read()) throw new ArgumentException("No message " + msgID);
                    MsgID = msgID;
                    Code = GlUtils.Cnv2Int(reader["Code"]);
                    From_Code = GlUtils.Cnv2Int(reader["From_Code"]);
                    User_Code = GlUtils.Cnv2Int(reader["User_Code"]);
                    Subject = reader["Subject"].ToString();
                    Message = reader["Message"].ToString();
                    // ReadMess is true only when the column holds a boolean true. DBNull, or any
                    // other type, gives false.
                    ReadMess = reader["ReadMess"] is bool read && read;
                    dDate = reader["dDate"].ToString();
                    tTime = reader["tTime"].ToString();
                }
            }
            // The note object always exists after this constructor. MsgAttachedFiles, however, is
            // left null unless withDependencies is true, so callers must not touch it otherwise.
            msgSharhErja = new Msg_SharhErja();
            if (!withDependencies) return;
            // Files are looked up by Code, so every receiver's row from one sending sees the same
            // files.
            MsgAttachedFiles = new Msg_AttachedFiles(Code, conn, trn);
            msgSharhErja.Read(this, conn, trn);
        }

        public static int GetMaxCode(SqlConnection conn, SqlTransaction trn)
        {
            // Returns the highest Code over all rows, read inside the given transaction. On an
            // empty table, max returns NULL.
            return GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select max(Code) from EmailBox", conn, trn));
        }

        /// <summary>The row to User_Code from the user, dated today, and its note.</summary>
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            // The sender and the date are always overwritten from the session, so any values set
            // on From_Code or dDate before Insert are ignored.
            From_Code = GlUtils.Cnv2Int(UserInfo.Code);
            dDate = UserSession.FCurrentDate;
            // Each new row starts unread and unarchived. MsgID is left to the database and is not
            // copied back into this object.
            using (SqlCommand cmd = new SqlCommand("INSERT INTO EmailBox (Code, From_Code, User_Code, Subject, Message, ReadMess, dDate, tTime, Archive) VALUES (@Code, @From_Code, @User_Code, @Subject, @Message, 0, @dDate, @tTime, 0)", conn, trn))
            {
                cmd.Parameters.AddWithValue("@Code", Code);
                cmd.Parameters.AddWithValue("@From_Code", From_Code);
                cmd.Parameters.AddWithValue("@User_Code", User_Code);
                cmd.Parameters.AddWithValue("@Subject", Subject ?? string.Empty);
                cmd.Parameters.AddWithValue("@Message", Message ?? string.Empty);
                cmd.Parameters.AddWithValue("@dDate", dDate);
                cmd.Parameters.AddWithValue("@tTime", tTime ?? string.Empty);
                cmd.ExecuteNonQuery();
            }
            // The note is inserted after the message row and in the same transaction, so rolling
            // back undoes both.
            msgSharhErja.Insert(this, conn, trn);
        }

        public void SetVisited(bool visited, SqlConnection conn)
        {
            // The database changes first, and the object's ReadMess follows only if that update
            // did not throw.
            Update("ReadMess", visited, conn);
            ReadMess = visited;
        }

        public void DoArchive(bool archive, SqlConnection conn)
        {
            // Archive has no property on this class, so only the row changes.
            Update("Archive", archive, conn);
        }

        void Update(string column, bool value, SqlConnection conn)
        {
            // The column name goes into the SQL text, and this class passes only "ReadMess" or
            // "Archive". The command has no transaction, so conn must already be open.
            using (SqlCommand cmd = new SqlCommand("update EmailBox set " + column + " = @Value where MsgID = @MsgID", conn))
            {
                cmd.Parameters.AddWithValue("@Value", value);
                // MsgID comes from the reading constructor; a message built with the parameterless
                // constructor has MsgID 0 here.
                cmd.Parameters.AddWithValue("@MsgID", MsgID);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
