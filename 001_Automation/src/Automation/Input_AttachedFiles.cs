/*
 * Holds either one file to store for a letter (ShomSabt, FileName, FileImage, KarbarCode) or all
 * files of a letter, which the loading constructor reads into dtInpAttachedFiles. The
 * parameterless constructor builds the table's columns, and the loading constructor chains to it
 * before adding rows from FileInput. Insert stores one file through a stored procedure, reads the
 * largest FileInputID as that file's key and then writes KarbarCode onto that row. The static
 * Delete removes one file by letter number and key. Every query runs on the connection and
 * transaction that the caller passes in.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The files attached to an incoming letter (table FileInput), and one such file to store.</summary>
    [Serializable]
    public class Input_AttachedFiles
    {
        public string ShomSabt { get; set; }
        public string FileName { get; set; }
        public byte[] FileImage { get; set; }
        /// <summary>The stored file's key, which Insert sets.</summary>
        public long FileInputID { get; set; }
        /// <summary>The user who attached the file; only he may delete it.</summary>
        public int KarbarCode { get; set; }

        /// <summary>The letter's files: FileInputID, ShomSabt, Serial, FileName, FileImage, KarbarCode.</summary>
        public DataTable dtInpAttachedFiles { get; set; }

        public Input_AttachedFiles()
        {
            // The loading constructor adds each row's values by position, so this column order
            // must stay in step with it.
            dtInpAttachedFiles = new DataTable("FileInput");
            dtInpAttachedFiles.Columns.Add("ShomSabt", typeof(string));
            dtInpAttachedFiles.Columns.Add("Serial", typeof(string));
            dtInpAttachedFiles.Columns.Add("FileName", typeof(string));
            dtInpAttachedFiles.Columns.Add("FileImage", typeof(byte[]));
            dtInpAttachedFiles.Columns.Add("KarbarCode", typeof(int));
            dtInpAttachedFiles.Columns.Add("FileInputID", typeof(long));
        }

        public Input_AttachedFiles(string ShomSabt, SqlConnection conn, SqlTransaction trn) : this()
        {
            // Both sides are trimmed, so a stored number such as '125 ' still matches a lookup for
            // '125'.
            using (SqlCommand command = new SqlCommand("select * from FileInput where ltrim(rtrim(ShomSabt)) = @ShomSabt order by FileInputID", conn, trn))
            {
                // ShomSabt must not be null, because Trim on null throws NullReferenceException
                // before the query runs.
                command.Parameters.AddWithValue("@ShomSabt", ShomSabt.Trim());
                using (SqlDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                        dtInpAttachedFiles.Rows.Add(reader["ShomSabt"], reader["Serial"], reader["FileName"], reader["FileImage"], GlUtils.Cnv2Int(reader["KarbarCode"]), GlUtils.Cnv2Long(reader["FileInputID"]));
            }
        }

        /// <summary>Stores the file through sp_FileInput and keeps who attached it.</summary>
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("sp_FileInput", conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@shom_sabt", SqlDbType.VarChar).Value = ShomSabt;
                // Each file stored through this method gets Serial "1".
                command.Parameters.Add("@Serial", SqlDbType.VarChar).Value = "1";
                command.Parameters.Add("@FileName", SqlDbType.VarChar).Value = FileName;
                command.Parameters.Add("@ImgName", SqlDbType.Image).Value = FileImage;
                command.ExecuteNonQuery();
            }
            // This is read in the same transaction right after the insert, and it takes the newest
            // row's key to be the largest one.
            FileInputID = GlUtils.Cnv2Long(GlUtils.ExecuteScalar("select max(FileInputID) from FileInput", conn, trn));
            // KarbarCode is not among the parameters sent to sp_FileInput, so it is set by this
            // separate update on the row found above.
            using (SqlCommand command = new SqlCommand("update FileInput set KarbarCode = @KarbarCode where FileInputID = @FileInputID", conn, trn))
            {
                command.Parameters.AddWithValue("@FileInputID", FileInputID);
                command.Parameters.AddWithValue("@KarbarCode", KarbarCode);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Both the letter number and the key must match, so a key that belongs to another letter
        /// deletes nothing. FileInputID arrives as a string, and SQL Server converts it to compare
        /// it with the column.
        /// </summary>
        public static void Delete(string ShomSabt, string FileInputID, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("delete from FileInput where ltrim(rtrim(ShomSabt)) = @ShomSabt and FileInputID = @FileInputID", conn, trn))
            {
                command.Parameters.AddWithValue("@ShomSabt", ShomSabt.Trim());
                command.Parameters.AddWithValue("@FileInputID", FileInputID);
                command.ExecuteNonQuery();
            }
        }
    }
}
