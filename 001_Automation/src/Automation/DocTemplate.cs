/*
 * Loads, lists, stores and removes the letterheads kept in table UserPaper. The serial constructor
 * reads one row on a connection of its own. GetDataTable lists the letterheads for a picker.
 * Insert and Update both go through Save, which can pick the next serial on the same open
 * connection just before it writes. Save and Delete report failure as the message text they return
 * rather than by throwing.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>A letterhead: a .docx with the placeholders the outgoing letters fill (table UserPaper).</summary>
    [Serializable]
    public class DocTemplate
    {
        public int Serial { get; set; }
        public string Dscr { get; set; }
        public byte[] Paper { get; set; }

        /// <summary>
        /// Serial stays 0 and Paper stays null here; Save later sends a null Paper as DBNull.
        /// </summary>
        public DocTemplate()
        {
            Dscr = string.Empty;
        }

        /// <summary>
        /// Throws InvalidOperationException when no row has the serial. Paper ends up null when the
        /// column holds DBNull, because the 'as' cast gives null.
        /// </summary>
        public DocTemplate(int serial, string connStr)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            using (SqlCommand command = new SqlCommand("select Serial, Dscr, Paper from UserPaper where Serial = @Serial", conn))
            {
                command.Parameters.AddWithValue("@Serial", serial);
                conn.Open();
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    if (!reader.Read()) throw new InvalidOperationException("No letterhead " + serial);
                    Serial = GlUtils.Cnv2Int(reader["Serial"]);
                    Dscr = reader["Dscr"].ToString();
                    Paper = reader["Paper"] as byte[];
                }
            }
        }

        /// <summary>The letterheads (Serial, Dscr) by name; with withBlank an empty one (Serial 0) first.</summary>
        public static DataTable GetDataTable(SqlConnection conn, bool withBlank, int cmdTimeout = 15)
        {
            DataTable dt = CSCode.DBManager.TableHandler.GetDataTable("select Serial, Dscr from UserPaper order by Dscr", conn, null, cmdTimeout);
            if (withBlank)
            {
                DataRow blank = dt.NewRow();
                blank["Serial"] = 0;
                blank["Dscr"] = string.Empty;
                // The blank row exists only in the returned DataTable and is never stored.
                // InsertAt(0) puts it ahead of the rows that the query sorted by Dscr.
                dt.Rows.InsertAt(blank, 0);
            }
            return dt;
        }

        /// <summary>Stores a new letterhead under the next serial; returns the message to show.</summary>
        public string Insert(string connStr)
        {
            return Save("insert into UserPaper (Serial, Dscr, Paper) values (@Serial, @Dscr, @Paper)", connStr, true);
        }

        public string Update(string connStr)
        {
            return Save("update UserPaper set Dscr = @Dscr, Paper = @Paper where Serial = @Serial", connStr, false);
        }

        /// <summary>
        /// With newSerial the serial is max + 1: stored serials 1, 2 and 5 give 6, and an empty
        /// table gives isnull 0 + 1 = 1. Any exception becomes the error text, and by then Serial
        /// may already hold the new value.
        /// </summary>
        private string Save(string sql, string connStr, bool newSerial)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(connStr))
                {
                    conn.Open();
                    if (newSerial) Serial = GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select isnull(max(Serial), 0) from UserPaper", conn)) + 1;
                    using (SqlCommand command = new SqlCommand(sql, conn))
                    {
                        command.Parameters.AddWithValue("@Serial", Serial);
                        command.Parameters.AddWithValue("@Dscr", Dscr ?? string.Empty);
                        // The parameter is typed explicitly, so it stays binary when Paper is null
                        // and DBNull.Value is sent.
                        command.Parameters.Add("@Paper", SqlDbType.Image).Value = (object)Paper ?? DBNull.Value;
                        command.ExecuteNonQuery();
                    }
                }
                return "ثبت شد";
            }
            catch (Exception ex)
            {
                return "خطا " + ex.Message;
            }
        }

        /// <summary>Removes the letterhead; returns the message to show.</summary>
        public static string Delete(int serial)
        {
            // An empty error string from GlUtils.ExecuteNonQuery means success. The statement runs
            // on the session's connection string.
            string error = GlUtils.ExecuteNonQuery("delete from UserPaper where Serial = " + serial, UserSession.ConnStr);
            return error == string.Empty ? "حذف شد" : "خطا " + error;
        }
    }
}
